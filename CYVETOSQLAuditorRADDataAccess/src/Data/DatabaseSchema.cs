/*
 * Column names of the local data store's tables, as the generated layer names them.
 */
namespace CYVETO.SQLAuditor.RAD.DatabaseSchema
{
    public enum schemaColumnsTable { ObjectName, ObjectOwner, ObjectType, Name, DataType }

    public enum viewschemaColumnsTable { ObjectName, ObjectType, Name, EmptyNotNULLStringCount }

    public enum tblReportTable { ReportID, ObjectID, Name, CategoryID, Summary, RuleID, ParentName, ObjectName, TableName }
}
