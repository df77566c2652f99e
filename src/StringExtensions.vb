Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

Namespace GalroRix
Public Module StringExtensions

    <Extension()>
    Function sustituyeString(query As String, parametro As String, valor As String) As String
        ' The \b stops "@id" from matching inside "@idx".
        Dim parametroRegEx As String = String.Format("\@{0}\b", parametro)
        If valor Is Nothing Then
            query = Regex.Replace(query, parametroRegEx, "NULL")
        Else
            ' The lambda makes the value literal, so a "$" in it is not read as a substitution;
            ' "it's" becomes 'it''s'.
            query = Regex.Replace(query, parametroRegEx, Function(m) "'" & valor.Replace("'", "''") & "'")
        End If

        Return query
    End Function

    <Extension()>
    Function sustituyeDecimal(query As String, parametro As String, valor As Double) As String
        Dim parametroRegEx As String = String.Format("\@{0}\b", parametro)
        If DBNull.Value.Equals(valor) Then
            query = Regex.Replace(query, parametroRegEx, "NULL")
        Else
            ' ToString uses the current culture, so a comma separator is swapped for a dot: 1,5
            ' becomes 1.5.
            query = Regex.Replace(query, parametroRegEx, valor.ToString.Replace(",", "."))
        End If

        Return query
    End Function

    <Extension()>
    Public Function ToCamelCase(cadena As String) As String
        ' Nothing or "" gives Nothing; otherwise each word is capitalised, so "hola MUNDO" becomes
        ' "Hola Mundo".
        Return If(String.IsNullOrEmpty(cadena), Nothing, StrConv(cadena, VbStrConv.ProperCase))
    End Function

    ''' <summary>
    ''' Not marked as an extension; ("42", 5) gives "00042", and strings already num characters or
    ''' longer are returned unchanged.
    ''' </summary>
    Public Function GetXCaracteres(cadena As String, num As Integer) As String
        Return cadena.PadLeft(num, "0"c)
    End Function
End Module
End Namespace
