/*
 * Cache result contract: cloneable through ICloneable, and IsValid checks it against given find
 * options.
 */
using System;

namespace UCServerConnector.Caching
{
	interface ICacheResult : System.ICloneable
	{
		bool IsValid(Model.IFindOptions findOptions);
	}
}
