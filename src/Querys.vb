Imports System.Data.Common

Namespace GalroRix
''' <summary>
''' Holds a query with its parameter names and values. The two arrays are paired by position, and
''' nothing checks that they match in length or are non-null.
''' </summary>
Public Class Querys
    Private _query As String = Nothing 'consulta (String)
    Private _parametros() As String = Nothing 'Array de parametros para las consultas (String)
    Private _valores() As Object = Nothing 'Array de valores que toman los parametros (Type)
    Private _list As List(Of String) = Nothing 'Lista de queries que se pueden ejecutar con otras conexiones a nivel de servidor (Pendientes de revisar)

    Sub New()
    End Sub

    Sub New(query As String, parametros As String(), valores As Object(), Optional list As List(Of String) = Nothing)
        _query = query
        _parametros = parametros
        _valores = valores
        _list = list
    End Sub

    Public Property query As String
        Get
            Return _query
        End Get
        Set(value As String)
            _query = value
        End Set
    End Property

    ''' <summary>
    ''' Arrays and the list are stored and returned by reference, so later changes made by a caller
    ''' show through here.
    ''' </summary>
    Public Property parametros As String()
        Get
            Return _parametros
        End Get
        Set(value As String())
            _parametros = value
        End Set
    End Property

    Public Property valores As Object()
        Get
            Return _valores
        End Get
        Set(value As Object())
            _valores = value
        End Set
    End Property

    Public Property list As List(Of String)
        Get
            Return _list
        End Get
        Set(value As List(Of String))
            _list = value
        End Set
    End Property
End Class
End Namespace
