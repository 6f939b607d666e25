Option Compare Text

Imports System.Data.SqlClient

Imports CYVETO.SQLAuditor.Common

Namespace Wizards
	''' <summary>
	''' Base class for the index wizards; subclasses set the step text and filter settings in their
	''' constructors and supply the table list and the scored column list, while CurrentTableName
	''' and RecordsCountOfCurrentTable only store what callers put in them.
	''' </summary>
	Public MustInherit Class IndexStrategy

		''' <summary>
		''' A VB array declared with (3) has four elements, 0 to 3, and Note has 0 to 2; an index
		''' beyond these throws IndexOutOfRangeException.
		''' </summary>
		Private m_strTitle(3) As String
		Private m_strDescription(3) As String
		Private m_strNote(2) As String

		Private m_strShowTablesMissingText As String
		Private m_strColumnToFilterHeader As String
		Private m_strColumnToFilter As String
		Private m_strTableListRowFilter As String

		''' <summary>
		''' Starts as an empty string and zero, not Nothing, before a caller assigns a value.
		''' </summary>
		Private m_currentTableName As String = String.Empty
		Private m_recordsCountOfCurrectTable As Integer = 0

		''' <summary>
		''' ByRef lets an override replace the caller's DataTable variable instead of filling an
		''' existing table.
		''' </summary>
		Public MustOverride Sub GetTableList(ByRef tableList As DataTable)

		''' <summary>
		''' Both overrides fill columnList and then set IsCandidate and UniquePercentage on each of
		''' its rows.
		''' </summary>
		Public MustOverride Sub GetColumnList(ByRef columnList As DataTable, ByVal strTableName As String)

		''' <summary>
		''' Because this is the default property, strategy(0) reads the same value as
		''' strategy.Title(0).
		''' </summary>
		Default Public Property Title(ByVal intIndex As Integer) As String
			Get
				Return (m_strTitle(intIndex))
			End Get
			Set(ByVal Value As String)
				m_strTitle(intIndex) = Value
			End Set
		End Property

		Public Property Description(ByVal intIndex As Integer) As String
			Get
				Return (m_strDescription(intIndex))
			End Get
			Set(ByVal Value As String)
				m_strDescription(intIndex) = Value
			End Set
		End Property

		Public Property Note(ByVal intIndex As Integer) As String
			Get
				Return (m_strNote(intIndex))
			End Get
			Set(ByVal Value As String)
				m_strNote(intIndex) = Value
			End Set
		End Property

		Public Property ShowTablesMissingText() As String
			Get
				Return (m_strShowTablesMissingText)
			End Get
			Set(ByVal Value As String)
				m_strShowTablesMissingText = Value
			End Set
		End Property

		Public Property ColumnToFilterHeader() As String
			Get
				Return (m_strColumnToFilterHeader)
			End Get
			Set(ByVal Value As String)
				m_strColumnToFilterHeader = Value
			End Set
		End Property

		Public Property ColumnToFilter() As String
			Get
				Return (m_strColumnToFilter)
			End Get
			Set(ByVal Value As String)
				m_strColumnToFilter = Value
			End Set
		End Property

		Public Property TableListRowFilter() As String
			Get
				Return (m_strTableListRowFilter)
			End Get
			Set(ByVal Value As String)
				m_strTableListRowFilter = Value
			End Set
		End Property

		Public Property CurrentTableName() As String
			Get
				Return (m_currentTableName)
			End Get
			Set(ByVal Value As String)
				m_currentTableName = Value
			End Set
		End Property

		Public Property RecordsCountOfCurrentTable() As Integer
			Get
				Return (m_recordsCountOfCurrectTable)
			End Get
			Set(ByVal Value As Integer)
				m_recordsCountOfCurrectTable = Value
			End Set
		End Property


	End Class
End Namespace
