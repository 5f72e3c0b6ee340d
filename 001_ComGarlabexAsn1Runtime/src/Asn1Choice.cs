namespace Com.Garlabex.Asn1.Runtime {
    using System;
    using System.IO;

    /// <summary>
    /// CHOICE: one of several options, numbered from 1 (choiceID); element holds its value.
    /// </summary>
    [Serializable()]
    public abstract class Asn1Choice : Asn1Type {
        protected int choiceID;
        protected Asn1Type element;

        /// <summary>Number of the option set, 0 when none is.</summary>
        public int ChoiceID {
            get { return choiceID; }
        }

        /// <summary>Name of the option set.</summary>
        public abstract string ElemName { get; }

        public void SetElement(int choiceId, Asn1Type value) {
            choiceID = choiceId;
            element = value;
        }

        public Asn1Type GetElement() {
            return element;
        }

        public override void Print(TextWriter outs, string varName, int level) {
            Indent(outs, level);
            outs.WriteLine(varName + " {");
            if (element != null)
                element.Print(outs, ElemName, level + 1);
            Indent(outs, level);
            outs.WriteLine("}");
        }

        public override string ToString() {
            return ElemName + ": " + element;
        }
    }
}
