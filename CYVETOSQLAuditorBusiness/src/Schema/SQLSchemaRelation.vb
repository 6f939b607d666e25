Option Compare Text

Imports System.Text


Namespace Schema
''' <summary>
''' A foreign-key relationship: names, owners and flags, plus two column lists loaded lazily, which
''' Script turns into ALTER TABLE statements.
''' </summary>
Public Class SQLSchemaRelation
Inherits SQLSchemaObjectBase


#Region " Attributes "

  Protected mintID As Integer
  Protected mColumnReferencingList As SQLSchemaColumnList
  Protected mColumnReferencedList As SQLSchemaColumnList

  ''' <summary>
  ''' SQL statements that LoadSchema runs to build the referencing and referenced column lists.
  ''' </summary>
  Protected mstrSchemaRelationColumnReferencingSQL As String
  Protected mstrSchemaRelationColumnReferencedSQL As String
  Protected mbolChecked As Boolean
  Protected mbolClustered As Boolean
  Protected mbolExcludeReplication As Boolean
  Protected mintFillFactor As Integer
  Protected mstrName As String

  Protected mstrReferencedKey As String
  ''' <summary>
  ''' Both owners default to dbo until they are set.
  ''' </summary>
  Protected mstrObjectOwner As String = "dbo"
  Protected mstrObjectName As String
  Protected mstrReferencedTableOwner As String = "dbo"
  Protected mstrReferencedTableName As String

  Protected mbolIsUpdateCascade As Boolean
  Protected mbolIsDeleteCascade As Boolean

#End Region

#Region " Properties "

  ''' <summary>
  ''' Only stores the connection string and the two column queries. Nothing is read from the
  ''' database until a guarded property or Script is used.
  ''' </summary>
  Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal pstrRelationColumnSQL As String, ByVal pstrRelationColumnReferencedSQL As String)
    MyBase.New()
    mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
    mstrSchemaRelationColumnReferencingSQL = pstrRelationColumnSQL
    mstrSchemaRelationColumnReferencedSQL = pstrRelationColumnReferencedSQL
  End Sub

  Public Property ID() As Integer
    Get
      CheckSchemaLoaded()
      Return mintID
    End Get
    Set(ByVal Value As Integer)
      mintID = Value
    End Set
  End Property

  ''' <summary>
  ''' Columns on this table. ColumnsReferenced holds the matching columns on the referenced table,
  ''' each in the order its query returns them.
  ''' </summary>
  Public ReadOnly Property Columns() As SQLSchemaColumnList
    Get
      CheckSchemaLoaded()
      Return mColumnReferencingList
    End Get
  End Property
  Public ReadOnly Property ColumnsReferenced() As SQLSchemaColumnList
    Get
      CheckSchemaLoaded()
      Return mColumnReferencedList
    End Get
  End Property

  Public Property IsChecked() As Boolean
    Get
      CheckSchemaLoaded()
      Return mbolChecked
    End Get
    Set(ByVal Value As Boolean)
      mbolChecked = Value
    End Set
  End Property

  Public Property IsClustered() As Boolean
    Get
      CheckSchemaLoaded()
      Return mbolClustered
    End Get
    Set(ByVal Value As Boolean)
      mbolClustered = Value
    End Set
  End Property


  Public Property IsExcludedFromReplication() As Boolean
    Get
      CheckSchemaLoaded()
      Return mbolExcludeReplication
    End Get
    Set(ByVal Value As Boolean)
      mbolExcludeReplication = Value
    End Set
  End Property

  Public Property FillFactor() As Integer
    Get
      CheckSchemaLoaded()
      Return mintFillFactor
    End Get
    Set(ByVal Value As Integer)
      mintFillFactor = Value
    End Set
  End Property

  Public Property Name() As String
    Get
      CheckSchemaLoaded()
      Return mstrName
    End Get
    Set(ByVal Value As String)
      mstrName = Value
    End Set
  End Property

  Public Property TableName() As String
    Get
      CheckSchemaLoaded()
      Return mstrObjectName
    End Get
    Set(ByVal Value As String)
      mstrObjectName = Value
    End Set
  End Property

  Public Property TableOwner() As String
    Get
      CheckSchemaLoaded()
      Return mstrObjectOwner
    End Get
    Set(ByVal Value As String)
      mstrObjectOwner = Value
    End Set
  End Property

  Public Property ReferencedKeyName() As String
    Get
      CheckSchemaLoaded()
      Return mstrReferencedKey
    End Get
    Set(ByVal Value As String)
      mstrReferencedKey = Value
    End Set
  End Property

  Public Property ReferencedTableName() As String
    Get
      CheckSchemaLoaded()
      Return mstrReferencedTableName
    End Get
    Set(ByVal Value As String)
      mstrReferencedTableName = Value
    End Set
  End Property

  Public Property ReferencedTableOwner() As String
    Get
      CheckSchemaLoaded()
      Return mstrReferencedTableOwner
    End Get
    Set(ByVal Value As String)
      mstrReferencedTableOwner = Value
    End Set
  End Property

  ''' <summary>
  ''' Unlike the other properties, the cascade flags do not trigger the lazy load.
  ''' </summary>
  Public Property IsUpdateCascade() As Boolean
    Get
      Return mbolIsUpdateCascade
    End Get
    Set(ByVal Value As Boolean)
      mbolIsUpdateCascade = Value
    End Set
  End Property

  Public Property IsDeleteCascade() As Boolean
    Get
      Return mbolIsDeleteCascade
    End Get
    Set(ByVal Value As Boolean)
      mbolIsDeleteCascade = Value
    End Set
  End Property
#End Region

#Region " Methods "


  ''' <summary>
  ''' Only the column lists come from the database. The scalar fields are not touched here, so
  ''' values assigned through setters before the first load survive it.
  ''' </summary>
  Protected Overrides Function LoadSchema() As Boolean
    mColumnReferencingList = New SQLSchemaColumnList(mstrSchemaSourceConnectionString, mstrSchemaRelationColumnReferencingSQL)
    mColumnReferencedList = New SQLSchemaColumnList(mstrSchemaSourceConnectionString, mstrSchemaRelationColumnReferencedSQL)

    mbolIsSchemaLoaded = True
    mbolIsSchemaCurrent = True
  End Function

  ''' <summary>
  ''' Builds the ALTER TABLE script that adds or drops this constraint. checkType decides whether
  ''' existing rows are validated when the constraint is added.
  ''' </summary>
  Public Overloads Function Script(ByVal scriptType As SQLScriptType, ByVal checkType As SQLSchemaRelationCheckType) As String

    CheckSchemaLoaded()

    Dim col As SQLSchemaColumn
    Dim sbScheamScript As New System.Text.StringBuilder(50)
    Dim bNoCheck As Boolean

    sbScheamScript.Append("ALTER TABLE [" + mstrObjectOwner + "].[" + mstrObjectName + "] ")
    Select Case scriptType
      Case SQLScriptType.Create, SQLScriptType.Alter
        ' UseLogic follows IsChecked, so an unchecked relation is added WITH NOCHECK. The other
        ' two types force the choice regardless of IsChecked.
        If checkType = SQLSchemaRelationCheckType.UseLogic Then
          If mbolChecked Then
            bNoCheck = False
          Else
            bNoCheck = True
          End If
        ElseIf checkType = SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate Then
          bNoCheck = True
        ElseIf checkType = SQLSchemaRelationCheckType.CheckDataIntegrityOnCreate Then
          bNoCheck = False
        Else    ' Should not get here
          ' An unknown check type shows a message box and then falls back to NOCHECK.
          MsgBox("Logic Error: Unknown checkType", MsgBoxStyle.Exclamation)
          bNoCheck = True
        End If
        If bNoCheck Then sbScheamScript.Append("WITH NOCHECK ")

        sbScheamScript.Append("ADD CONSTRAINT " + Environment.NewLine + _
            "	[" + mstrName + "] FOREIGN KEY" + Environment.NewLine + _
            "	(" + Environment.NewLine)

        ' Each column is written followed by a comma and a line break.
        For Each col In mColumnReferencingList
          sbScheamScript.Append("	[" + col.Name + "]," + Environment.NewLine)
        Next
        ' Removes the last column's comma and line break, which is three characters with a CR LF
        ' line break; at least one column is expected.
        sbScheamScript.Remove(sbScheamScript.Length - 3, 3)

        sbScheamScript.Append(Environment.NewLine + "	) REFERENCES [" + mstrReferencedTableOwner + "].[" + mstrReferencedTableName + "]" + Environment.NewLine & _
            "	(" + Environment.NewLine)

        For Each col In mColumnReferencedList
          sbScheamScript.Append("	[" + col.Name + "]," + Environment.NewLine)
        Next
        sbScheamScript.Remove(sbScheamScript.Length - 3, 3)

        sbScheamScript.Append(Environment.NewLine + "	)" + Environment.NewLine)

        ' Cascade clauses are written only for checked relations.
        If mbolChecked Then
          If mbolIsUpdateCascade Then
            sbScheamScript.Append("	ON UPDATE CASCADE" + Environment.NewLine)
          Else

          End If
          If mbolIsDeleteCascade Then
            sbScheamScript.Append("	ON DELETE CASCADE" + Environment.NewLine)
          Else

          End If
        End If
        If mbolExcludeReplication Then
          sbScheamScript.Append("	NOT FOR REPLICATION" + Environment.NewLine)
        End If

        ' An unchecked relation is added and then disabled by a second ALTER TABLE ... NOCHECK
        ' CONSTRAINT statement, so the script holds two statements.
        If mbolChecked Then
        Else
          sbScheamScript.Append("ALTER TABLE [" + mstrObjectOwner + "].[" + mstrObjectName + "] " + Environment.NewLine + _
                                "	NOCHECK CONSTRAINT [" + mstrName + "]" + Environment.NewLine)
        End If

      Case SQLScriptType.Drop
        ' Drop reuses the ALTER TABLE prefix written above, giving ALTER TABLE [owner].[table]
        ' followed by DROP CONSTRAINT [name].
        sbScheamScript.Append(Environment.NewLine + "	DROP CONSTRAINT [" + mstrName + "]" + Environment.NewLine)
    End Select

    ' Every script ends with two line breaks, so scripts joined together stay on separate lines.
    sbScheamScript.Append(Environment.NewLine + Environment.NewLine)
    Return sbScheamScript.ToString
  End Function

  Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String
    ' Uses UseLogic, so the NOCHECK choice follows IsChecked.
    Return Script(scriptType, SQLSchemaRelationCheckType.UseLogic)
  End Function


  ''' <summary>
  ''' Describes the relation passed in, not this instance. Example: "Relationship [FK_A]:
  ''' Orders(CustID)--&gt;Customers(ID)". Reading that relation's Columns may trigger its lazy load.
  ''' </summary>
  Public Function GetRelationshipDescription(ByVal relation As SQLSchemaRelation) As String
    Dim strResult As String
    Dim column As SQLSchemaColumn


    strResult = "Relationship [" + relation.Name + "]: "
    strResult = strResult + relation.TableName + "("

    For Each column In relation.Columns
      strResult = strResult + column.Name + ","
    Next
    ' Drops the comma after the last column name.
    strResult = Left(strResult, Len(strResult) - 1)
    strResult = strResult + ")-->"

    strResult = strResult + relation.ReferencedTableName + "("

    For Each column In relation.ColumnsReferenced
      strResult = strResult + column.Name + ","
    Next
    strResult = Left(strResult, Len(strResult) - 1)
    strResult = strResult + ")"

    Return strResult
  End Function

#End Region

End Class
End Namespace
