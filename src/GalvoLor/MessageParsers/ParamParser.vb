' Reads named Param elements out of XML messages and turns their trimmed text into strings,
' integers, booleans, dates, decimals or doubles. Each XmlNode overload finds the parameter
' through GetParamAsString, and the XElement overloads copy the element into a new XmlDocument and
' delegate to it. The nullable variants return Nothing when the text is missing or blank;
' otherwise they call the matching non-nullable method, which looks the node up a second time. The
' integer, decimal and double parsers throw on missing or malformed text, while the boolean parser
' falls back to False.
Imports System.Globalization
Imports System.Xml.Linq

Namespace GalvoLor.MessageParsers
Public Class ParamParser

    Public Function GetParamAsString(xmlNode As System.Xml.XmlNode, paramName As String) As String
        ' The ".//" prefix searches every descendant of xmlNode, not only its direct children.
        ' SelectSingleNode returns the first match in document order, so when two Params share a
        ' name, the earlier one wins.
        Dim query As String = String.Format(".//Param[@Name='{0}']", paramName)
        Dim paramNode As System.Xml.XmlNode = xmlNode.SelectSingleNode(query)

        If paramNode Is Nothing OrElse paramNode.InnerText Is Nothing Then
            Return Nothing
        End If

        ' Trimming turns whitespace-only text into an empty string, which the nullable variants
        ' then treat as an absent parameter.
        Return paramNode.InnerText.Trim()
    End Function

    Public Function GetParamAsString(element As XElement, paramName As String) As String
        Return GetParamAsString(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsInteger(xmlNode As System.Xml.XmlNode, paramName As String) As Integer
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        Dim intValue As Integer

        ' This parse uses the current culture's integer rules, unlike the invariant culture used
        ' for decimals and doubles. For example, " 42 " becomes 42. Text such as "4.2", or Nothing
        ' from a missing parameter, fails the parse and reaches the throw.
        If Integer.TryParse(textValue, intValue) Then
            Return intValue
        End If

        Throw New Exception("Unable to parse value as integer: " & textValue)
    End Function

    Public Function GetParamAsInteger(element As XElement, paramName As String) As Integer
        Return GetParamAsInteger(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsBoolean(xmlNode As System.Xml.XmlNode, paramName As String) As Boolean
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        If String.IsNullOrEmpty(textValue) Then
            Return False
        End If

        ' The comparison ignores case, so "Yes" and "TRUE" give True. Any other text, including
        ' "no", "0" or "2", falls through to False.
        Select Case textValue.ToLower.Trim
            Case "y", "yes", "true", "1"
                Return True

        End Select

        Return False
    End Function

    Public Function GetParamAsBooleanNullable(xmlNode As System.Xml.XmlNode, paramName As String) As Boolean?
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        ' This first lookup only tests for presence; GetParamAsBoolean below searches the node
        ' again to read the value.
        If String.IsNullOrEmpty(textValue) Then
            Return Nothing
        End If

        Return GetParamAsBoolean(xmlNode, paramName)
    End Function

    Public Function GetParamAsDateTime(xmlNode As System.Xml.XmlNode, paramName As String) As Date
        Dim textValue As String = GetParamAsString(xmlNode, paramName)
        ' When the parameter is absent, Nothing goes straight to MsgReader.CDateFromString, and
        ' that method decides what happens.
        Return MsgReader.CDateFromString(textValue)
    End Function

    Public Function GetParamAsDateTime(element As XElement, paramName As String) As Date
        Return GetParamAsDateTime(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsDateTimeNullable(xmlNode As System.Xml.XmlNode, paramName As String) As Date?
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        If String.IsNullOrEmpty(textValue) Then
            Return Nothing
        End If

        Return MsgReader.CDateNullableFromString(textValue)
    End Function

    Public Function GetParamAsDateTimeNullable(element As XElement, paramName As String) As Date?
        Return GetParamAsDateTimeNullable(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsIntegerNullable(xmlNode As System.Xml.XmlNode, paramName As String) As Integer?
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        If String.IsNullOrEmpty(textValue) Then
            Return Nothing
        End If

        Return GetParamAsInteger(xmlNode, paramName)
    End Function

    Public Function GetParamAsIntegerNullable(element As XElement, paramName As String) As Integer?
        Return GetParamAsIntegerNullable(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsDecimal(xmlNode As System.Xml.XmlNode, paramName As String) As Decimal
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        Dim value As Decimal

        ' NumberStyles.Any with the invariant culture accepts signs, parentheses, thousands
        ' separators and exponents. For example, "1,234.50" gives 1234.50. A comma as the decimal
        ' mark is read as a thousands separator instead.
        If Decimal.TryParse(textValue, NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
            Return value
        End If

        Throw New Exception("Unable to parse value as decimal: " & textValue)
    End Function

    Public Function GetParamAsDecimal(element As XElement, paramName As String) As Decimal
        Return GetParamAsDecimal(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsDecimalNullable(xmlNode As System.Xml.XmlNode, paramName As String) As Decimal?
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        If String.IsNullOrEmpty(textValue) Then
            Return Nothing
        End If

        Return GetParamAsDecimal(xmlNode, paramName)
    End Function

    Public Function GetParamAsDecimalNullable(element As XElement, paramName As String) As Decimal?
        Return GetParamAsDecimalNullable(ConvertToXmlNode(element), paramName)
    End Function

    Public Function GetParamAsDouble(xmlNode As System.Xml.XmlNode, paramName As String) As Double
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        ' Float with AllowThousands accepts "1,234.5e2" as 123450. Parentheses and currency
        ' symbols, which the decimal parser accepts, fail here and lead to the throw.
        Dim number As Double

        ' The invariant culture's number format is used here, as for decimals.
        If Double.TryParse(textValue, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, number) Then
            Return number
        End If

        Throw New Exception("Unable to parse value as double: " & textValue)
    End Function

    Public Function GetParamAsDoubleNullable(xmlNode As System.Xml.XmlNode, paramName As String) As Double?
        Dim textValue As String = GetParamAsString(xmlNode, paramName)

        If String.IsNullOrEmpty(textValue) Then
            Return Nothing
        End If

        Return GetParamAsDouble(xmlNode, paramName)
    End Function

    Public Function GetParamAsDouble(element As XElement, paramName As String) As Double
        Return GetParamAsDouble(ConvertToXmlNode(element), paramName)
    End Function

    Private Function ConvertToXmlNode(element As XElement) As System.Xml.XmlNode
        ' The query then runs on a separate XmlDocument copy, so the source XElement is never
        ' changed. The copy's root is a child of the document node, so a Param element passed in
        ' directly can match its own name. The XmlNode overloads search only below the node they
        ' are given.
        Using reader As System.Xml.XmlReader = element.CreateReader
            Dim doc As New System.Xml.XmlDocument
            doc.Load(reader)
            Return doc
        End Using
    End Function

End Class
End Namespace
