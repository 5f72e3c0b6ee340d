using System;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;


namespace UCServerConnector.Model
{
    /// <summary>
    /// This argument extends the <see cref="NetDatabaseTaskFindOptions"/> by an <see cref="NetDatabaseTaskFindExtendedOptions.eTag"/> that can be used to find the changes between 2 search requests. 
    /// </summary>
    public class NetDatabaseTaskFindExtendedOptions : NetDatabaseTaskFindOptions
    {
          /// <summary>
        /// Gets / sets the value of the eTag argument that is used to fetch changed entries since the last request. Set it to Guid.Empty if you want to get the full search result.
        /// </summary>
        public Guid eTag = Guid.Empty;

        /// <summary>
        /// Gets / sets the value of the new search argument flag. The new search flag is needed to notify the <c>LCC</c> about a new search if it requests the last search results. This prevents misimpentations of the search plugin at the <c>LCC</c>.
        /// </summary>
        public bool? newSearch = null;


        /// <summary>
        /// Create a new instance of <see cref="NetDatabaseTaskFindExtendedOptions"/>.
        /// </summary>
        public NetDatabaseTaskFindExtendedOptions() : base() { }
    }
}
