/*
 * Captures a PER encoding as it is written so that it can be traced, and prints it as bit fields.
 * Enable must run first: it creates the bit-field list and a capture stream, and registers that
 * stream with the output stream. Until then, Print and ResetTrace do nothing.
 */
namespace Com.Garlabex.Asn1.Runtime {
	using System;
	using System.IO;

	public class Asn1PerOutputStreamTraceHandler: Asn1PerTraceHandler {
		private Asn1PerOutputStream mMessageStream = null;
		private MemoryStream mCaptureBuffer = null;

		public Asn1PerOutputStreamTraceHandler (Asn1PerOutputStream outs) 
			: base(outs.mBuffer)
		{
			mMessageStream = outs;
		} // Asn1PerOutputStreamTraceHandler ()

		public override void  Enable ()
		{
			mBitFieldList = new Asn1PerBitFieldList ();
			mCaptureBuffer = new MemoryStream (256);
			mMessageStream.AddCaptureBuffer (mCaptureBuffer);

		} // Enable()

		public override void  Print (System.IO.StreamWriter outs, String varName)
		{
			if (mBitFieldList != null) {
				try {
					 // Print copies the captured bytes into a new stream, so printing never moves
					 // the capture buffer's own position.
					 MemoryStream stream = new MemoryStream(mCaptureBuffer.ToArray());
					 Asn1PerBitFieldPrinter printer = 
						  new Asn1PerBitFieldPrinter (mMessageStream.mBuffer, stream);
					 printer.Print (outs, varName);
				}
				catch (Exception e) {
					// A printing failure writes the message into the trace output and the stack
					// trace to standard error; the exception is not thrown again.
					outs.WriteLine (e.Message);
					Console.Error.Write (e.StackTrace);
				}
			} // if
		} // Print

		public override void  Reset ()
		{
		} // Reset

		public virtual void  ResetTrace ()
		{
			if (mBitFieldList != null) {
				mBitFieldList.Reset ();
				// Rewinding and then truncating empties the capture buffer, so the next trace
				// starts with no bytes.
				mCaptureBuffer.Seek(0, SeekOrigin.Begin);
                                mCaptureBuffer.SetLength(0);
			} // if
		} // ResetTrace

	} // Asn1PerOutputStreamTraceHandler

} // Com.Garlabex.Asn1.Runtime
