// Stand-in for Microsoft SQL Server: the hierarchyid type. A value is kept in SQL Server's own binary form, made and
// read by Microsoft.SqlServer.Types.SqlHierarchyId itself (what SqlClient reads back into that type and sends as a
// UDT parameter); text ('/1/2/') becomes a hierarchyid by CAST/CONVERT or when it is sent as one.
using System.Data.SqlTypes;
using Microsoft.SqlServer.Types;

namespace SqlServerStandIn;

public static class Hier
{
    /// <summary>The CLR type SQL Server names for a hierarchyid column (TDS UDT metadata).</summary>
    public const string AssemblyQualifiedName = "Microsoft.SqlServer.Types.SqlHierarchyId, Microsoft.SqlServer.Types, Version=11.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91";

    /// <summary>hierarchyid::Parse: the binary form of a path such as /1/ or /1/3.2/.</summary>
    public static byte[] FromText(string text)
    {
        SqlHierarchyId h;
        try { h = SqlHierarchyId.Parse(new SqlString(text)); }
        catch (Exception ex) when (ex is not TsqlException)
        {
            throw new TsqlException(6522, "A .NET Framework error occurred during execution of user-defined routine or aggregate \"hierarchyid\": " +
                "Microsoft.SqlServer.Types.HierarchyIdException: 24001: SqlHierarchyId.Parse failed because the input string '" + text + "' is not a valid string representation of a SqlHierarchyId node.");
        }
        using var ms = new MemoryStream();
        using (var w = new BinaryWriter(ms)) h.Write(w);
        return ms.ToArray();
    }
}
