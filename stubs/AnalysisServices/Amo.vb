' Stand-in for AMO (Microsoft.AnalysisServices), which no package registry serves. It is not
' Analysis Services: it holds only the members AnalysisServicesHelper calls, reads the databases,
' cubes and dimensions of each Data Source from AnalysisServices.xml beside the program, and writes
' each process time back into that file, so a later connection reads LastProcessed again. Like a
' real server, which processes under its own account, it opens the file when the Server is made,
' as the program's own user, so a connection as a logged-on user still keeps its process times.
Imports System.Collections
Imports System.Data.Common
Imports System.IO
Imports System.Xml.Linq

Namespace Microsoft.AnalysisServices
Public Enum ProcessType
    ProcessFull
    ProcessData
    ProcessUpdate
End Enum

Public Class Server
    Implements IDisposable

    Private ReadOnly fichero As New FileStream(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AnalysisServices.xml"), FileMode.Open)
    Private documento As XDocument

    Public Property Databases As DatabaseCollection

    Public Sub Connect(connectionString As String)
        Dim cadena As New DbConnectionStringBuilder With {.ConnectionString = connectionString}
        documento = XDocument.Load(fichero)
        Dim servidor As XElement = documento.Root.Elements("servidor").FirstOrDefault(Function(s) s.@nombre = CStr(cadena("Data Source")))
        If servidor Is Nothing Then Throw New IOException("No se puede conectar al servidor " & CStr(cadena("Data Source")))
        Databases = New DatabaseCollection(servidor, Sub()
                                                         fichero.SetLength(0)
                                                         documento.Save(fichero)
                                                         fichero.Flush()
                                                     End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        fichero.Dispose()
        documento = Nothing
        Databases = Nothing
    End Sub
End Class

''' <summary>One element of the file; Process stamps it with the current time and saves the file.</summary>
Public MustInherit Class ObjetoOlap
    Protected ReadOnly elemento As XElement
    Protected ReadOnly guardar As Action

    Protected Sub New(elemento As XElement, guardar As Action)
        Me.elemento = elemento
        Me.guardar = guardar
    End Sub

    Public Overridable Sub Process(tipo As ProcessType)
        elemento.SetAttributeValue("ultimoProceso", Date.Now.ToString("o"))
        guardar()
    End Sub
End Class

Public Class DatabaseCollection
    Private ReadOnly servidor As XElement
    Private ReadOnly guardar As Action

    Friend Sub New(servidor As XElement, guardar As Action)
        Me.servidor = servidor
        Me.guardar = guardar
    End Sub

    Public Function FindByName(nombre As String) As Database
        Dim elemento As XElement = servidor.Elements("database").FirstOrDefault(Function(d) d.@nombre = nombre)
        Return If(elemento Is Nothing, Nothing, New Database(elemento, guardar))
    End Function
End Class

Public Class Database
    Inherits ObjetoOlap

    Friend Sub New(elemento As XElement, guardar As Action)
        MyBase.New(elemento, guardar)
    End Sub

    Public ReadOnly Property Cubes As New CubeCollection(elemento, guardar)

    Public Overrides Sub Process(tipo As ProcessType)
        For Each cubo As XElement In elemento.Elements("cube")
            Call New Cube(cubo, guardar).Process(tipo)
        Next
        MyBase.Process(tipo)
    End Sub
End Class

Public Class CubeCollection
    Private ReadOnly database As XElement
    Private ReadOnly guardar As Action

    Friend Sub New(database As XElement, guardar As Action)
        Me.database = database
        Me.guardar = guardar
    End Sub

    Default Public ReadOnly Property Item(nombre As String) As Cube
        Get
            Dim elemento As XElement = database.Elements("cube").FirstOrDefault(Function(c) c.@nombre = nombre)
            If elemento Is Nothing Then Throw New ArgumentException($"El cubo {nombre} no existe en {database.@nombre}")
            Return New Cube(elemento, guardar)
        End Get
    End Property
End Class

Public Class Cube
    Inherits ObjetoOlap

    Friend Sub New(elemento As XElement, guardar As Action)
        MyBase.New(elemento, guardar)
    End Sub

    Public ReadOnly Property Dimensions As IEnumerable
        Get
            Return elemento.Elements("dimension").Select(Function(d) New CubeDimension(New Dimension(d, guardar))).ToList()
        End Get
    End Property

    Public ReadOnly Property LastProcessed As Date
        Get
            Return If(elemento.@ultimoProceso Is Nothing, Date.MinValue, Date.Parse(elemento.@ultimoProceso, Nothing, Globalization.DateTimeStyles.RoundtripKind))
        End Get
    End Property
End Class

Public Class CubeDimension
    Friend Sub New(dimension As Dimension)
        Me.Dimension = dimension
    End Sub

    Public ReadOnly Property Dimension As Dimension
End Class

Public Class Dimension
    Inherits ObjetoOlap

    Friend Sub New(elemento As XElement, guardar As Action)
        MyBase.New(elemento, guardar)
    End Sub
End Class
End Namespace
