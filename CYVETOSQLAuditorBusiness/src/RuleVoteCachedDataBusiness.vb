' Reads and writes one contact's vote on one rule in the local OLE DB store. GetLastVote reports
' Unknown when no vote is stored. InsertVote and UpdateVote share one parameter builder, and
' nothing here checks whether a row for the rule and contact pair already exists before either
' runs.
Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.Common

''' <summary>The vote each contact gave each rule, kept in tblVoteHistory of the local data store.</summary>
Public NotInheritable Class RuleVoteCachedDataBusiness

    ''' <summary>The stored vote, or ERuleAgreement.Unknown when the contact has not voted on the rule.</summary>
    Public Shared Function GetLastVote(ByVal ruleIntID As Integer, ByVal contactID As Integer) As ERuleAgreement
        Using connection As New OleDbConnection(gstrCnnStrAccessAuditorData)
            ' OLE DB binds "?" placeholders by position, not by name, so the parameters must be
            ' added in the same order as the placeholders.
            Dim command As New OleDbCommand("SELECT Vote FROM tblVoteHistory WHERE RuleID = ? AND ContactID = ?", connection)
            command.Parameters.AddWithValue("@RuleID", ruleIntID)
            command.Parameters.AddWithValue("@ContactID", contactID)
            connection.Open()
            Dim vote As Object = command.ExecuteScalar()
            ' ExecuteScalar returns Nothing when no row matches and DBNull when Vote is null, and
            ' both cases map to Unknown.
            If vote Is Nothing OrElse IsDBNull(vote) Then Return ERuleAgreement.Unknown
            Return CType(CInt(vote), ERuleAgreement)
        End Using
    End Function

    Public Shared Sub InsertVote(ByVal ruleIntID As Integer, ByVal contactID As Integer, ByVal vote As ERuleAgreement)
        clsLocalDataHandling.ExecuteNonQuery("INSERT INTO tblVoteHistory (Vote, RuleID, ContactID) VALUES (?, ?, ?)", VoteParameters(ruleIntID, contactID, vote))
    End Sub

    Public Shared Sub UpdateVote(ByVal ruleIntID As Integer, ByVal contactID As Integer, ByVal vote As ERuleAgreement)
        clsLocalDataHandling.ExecuteNonQuery("UPDATE tblVoteHistory SET Vote = ? WHERE RuleID = ? AND ContactID = ?", VoteParameters(ruleIntID, contactID, vote))
    End Sub

    Private Shared Function VoteParameters(ByVal ruleIntID As Integer, ByVal contactID As Integer, ByVal vote As ERuleAgreement) As OleDbParameter()
        ' The order Vote, RuleID, ContactID matches the placeholders of both the INSERT and the
        ' UPDATE, which is why one array serves both statements.
        Return New OleDbParameter() {New OleDbParameter("@Vote", CInt(vote)), New OleDbParameter("@RuleID", ruleIntID), New OleDbParameter("@ContactID", contactID)}
    End Function

End Class
