// Stand-ins for the Windows COM libraries ADOX (Microsoft ADO Ext. for DDL and Security) and
// JRO (Jet and Replication Objects). Jet does not exist here: .mdb files can be neither created
// nor compacted, so both refuse with an error.
using System;

namespace ADOX
{
    public interface Catalog
    {
        object Create(string ConnectString);
    }
}

namespace JRO
{
    public class JetEngine
    {
        public void CompactDatabase(string SourceConnection, string DestConnection)
        {
            throw new NotSupportedException("Jet (Microsoft.Jet.OLEDB.4.0) is not available on this system.");
        }
    }
}
