Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.ComponentModel.DataAnnotations

Namespace GalroRix
''' <summary>
''' Defines the data shapes for the Sesame user-id, vacation and user responses. Each response class
''' pairs a nullable Success, an untyped Error and a Data list, and each list item wraps one entity
''' in a named property. Most scalar properties are nullable, so a value absent from the source
''' stays Nothing instead of turning into zero or False. The empty Sesame_Models class declares no
''' members.
''' </summary>
Public Class Sesame_Models
End Class


Public Class SesameUserIdModel
    Public Property userId As String

End Class


Public Class SesameVacationsModel
    Public Property Success As Boolean?
    ''' <summary>
    ''' Brackets let Error, a Visual Basic keyword, be used as the property name.
    ''' </summary>
    Public Property [Error] As Object
    Public Property Data As List(Of DatumVacations)
End Class


Public Class DatumVacations
    Public Property Vacation As Vacation
End Class

Public Class Vacation
    Public Property Name As String
    ''' <summary>
    ''' Holds the vacation's days as DateTimeOffset values, so each entry keeps its UTC offset.
    ''' </summary>
    Public Property Data As List(Of DateTimeOffset)
    Public Property Limit As Long?
    Public Property DateLimit As Object
    Public Property Requests As String
    Public Property Year As Long?
    Public Property Type As TypeEnum?
    Public Property VacationsId As Guid?
    Public Property Id As Guid?
    Public Property CompanyId As Guid?
    ''' <summary>
    ''' Typed as Object, so its shape is not fixed here.
    ''' </summary>
    Public Property UserId As Object
    Public Property Created As DateTimeOffset?
    Public Property Modified As DateTimeOffset?
    Public Property Color As String
    Public Property PermissionGroup As String
    Public Property PaidPermission As Boolean?
    Public Property JustificationConfig As Long?
    Public Property UseInNextYear As Boolean?
    Public Property NotDiscountHours As Boolean?
End Class

Public Class SesameUsersModel
    Public Property Success As Boolean?
    Public Property [Error] As Object
    Public Property Data As List(Of DatumUsers)
End Class

Public Class DatumUsers
    Public Property User As User
End Class

Public Class User
    Public Property Id As Guid?
    Public Property Name As String
    Public Property Surname As String
    Public Property Email As String
    Public Property DepartmentId As String
    Public Property Dni As String
    Public Property Code As Long?
    Public Property Pin As Long?
    Public Property Birthday As DateTimeOffset?
    Public Property Active As Boolean?
    Public Property Connected As Boolean?
    Public Property Created As DateTimeOffset?
    ''' <summary>
    ''' A user can belong to several work centres, listed by Guid.
    ''' </summary>
    Public Property WorkcenterIds As List(Of Guid)
    Public Property IdContracts As List(Of Object)

End Class

End Namespace
