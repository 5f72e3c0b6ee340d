/*
 * Static readonly integers: XERINIT through XEREND are codes 0 to 3, and XERINDENT also equals 3.
 */
namespace Com.Garlabex.Asn1.Runtime
{
	public struct Asn1XerEncoder_Fields
	{
		public static readonly int XERINDENT = 3;
	    public static readonly int XERINIT = 0;
	    public static readonly int XERSTART = 1;
	    public static readonly int XERDATA = 2;
		public static readonly int XEREND = 3;
	    
	}
}
