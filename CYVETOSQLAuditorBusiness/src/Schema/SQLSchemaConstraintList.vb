Option Compare Text

Imports System.Collections.Generic

Namespace Schema
    ''' <summary>
    ''' Schema information for single SQL Server Constraint List.
    ''' </summary>
    Public Class SQLSchemaConstraintList
        Inherits SQLSchemaObjectBase
        Implements IEnumerable

#Region " Private Member Variables / Field / Property Bags "
        ''' <summary>
        ''' Holds SQLSchemaConstraint objects in ConstraintName order as read by LoadSchema. It is
        ''' cleared and refilled on each load, and the indexers, Count and GetEnumerator all read
        ''' from it.
        ''' </summary>
        Protected maylConstraint As New ArrayList

        ''' <summary>
        ''' Table name used to filter the repository rows. Only the table name is matched, so
        ''' constraints of same-named tables under different owners all come back together.
        ''' </summary>
        Protected mstrTableNameOwner As String

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Schema information for single SQL Server Constraint List.
        ''' </summary>
        ''' <param name="pstrSchemaSourceConnectionString"></param>
        ''' <param name="pstrTableNameOwner">Talbe name of the list owner.</param>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, _
        ByVal pstrTableNameOwner As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrTableNameOwner = pstrTableNameOwner

            mstrSchemaSourceSQL = "schemaConstraints"

        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Linear search that returns the first constraint whose name matches, or Nothing when none
        ''' does. Because of Option Compare Text the match ignores case, so "pk_orders" finds
        ''' "PK_Orders".
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pstrConstraintName As String) As SQLSchemaConstraint
            Get
                Dim objConstraint As SQLSchemaConstraint

                CheckSchemaLoaded()

                'loop to search 
                For Each objConstraint In maylConstraint
                    If objConstraint.ConstraintName = pstrConstraintName Then
                        Return objConstraint
                    End If
                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Position follows the ORDER BY [ConstraintName] of the load query. An index outside 0 to
        ''' Count - 1 raises ArgumentOutOfRangeException from the ArrayList.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SQLSchemaConstraint
            Get

                CheckSchemaLoaded()

                Return CType(maylConstraint.Item(index), SQLSchemaConstraint)

            End Get
        End Property

        Public Property TableNameOwner() As String
            Get
                Return mstrTableNameOwner
            End Get
            Set(ByVal Value As String)
                mstrTableNameOwner = Value
            End Set
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()

                Return maylConstraint.Count()
            End Get
        End Property

#End Region

#Region " Public Events"
#End Region

#Region " Public Methods/Sub/Functions "

        ''' <summary>
        ''' Load schema information for database.
        ''' </summary>
        Protected Overrides Function LoadSchema() As Boolean

            With Me

                Dim objDataReader As System.Data.OleDb.OleDbDataReader

                ' Apostrophes in the table name are doubled so the value stays one SQL literal.
                ' For example, O'Hara becomes 'O''Hara'.
                objDataReader = .GetSchemaDataReader("SELECT * FROM [" & _
                mstrSchemaSourceSQL & "] WHERE [TableName]='" & Replace(mstrTableNameOwner, "'", "''") & _
                "' ORDER BY [ConstraintName]")

                Try

                Dim objConstraint As SQLSchemaConstraint

                ' Clearing first keeps a repeated load from appending a second copy of every row.
                maylConstraint.Clear()

                Do While objDataReader.Read()
                    objConstraint = New SQLSchemaConstraint(mstrSchemaSourceConnectionString)

                    ' Convert.ToBoolean throws on a DBNull value, so the Checked and Exclude
                    ' columns must hold a value in every row. The string columns below become
                    ' empty strings when null.
                    objConstraint.IsChecked _
                    = Convert.ToBoolean(objDataReader("Checked"))

                    '' Constraint Name
                    objConstraint.ConstraintName _
                    = Convert.ToString(objDataReader("ConstraintName"))

                    objConstraint.IsExcludedFromReplication _
                    = Convert.ToBoolean(objDataReader("Exclude"))

                    '' Table Name
                    objConstraint.TableName _
                    = Convert.ToString(objDataReader("TableName"))

                    '' Table Owner
                    objConstraint.TableOwner _
                    = Convert.ToString(objDataReader("TableOwner"))

                    '' Constraint Script
                    objConstraint.Text _
                    = Convert.ToString(objDataReader("Text"))

                    maylConstraint.Add(objConstraint)
                Loop

                Finally
                objDataReader.Close()
                End Try

                ' Both flags are set only after every row has been read and the reader closed.
                mbolIsSchemaLoaded = True
                mbolIsSchemaCurrent = True

            End With

        End Function


        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' The ArrayList enumerator raises InvalidOperationException if the list is reloaded
            ' while a caller is still iterating.
            CheckSchemaLoaded()
            Return maylConstraint.GetEnumerator()
        End Function
#End Region
    End Class
End Namespace
