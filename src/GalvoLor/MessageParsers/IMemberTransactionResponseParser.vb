Imports Calrevel.GalvoLor.DataTypes

Namespace GalvoLor.MessageParsers
''' <summary>
''' Parsers of the loyalty service's transaction history reply implement this. Callers depend only
''' on the returned sequence.
''' </summary>
Public Interface IMemberTransactionResponseParser
    ''' <summary>
    ''' Takes the xml message returned from the loyalty web service and returns a collection of member transactions.
    ''' </summary>
    ''' <param name="xml">the response from the web service</param>
    ''' <returns>a collection of member transactions</returns>
    Function GetMemberTransactions(xml As String) As IEnumerable(Of DataTypes.MemberTransaction)
End Interface
End Namespace
