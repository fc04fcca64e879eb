' A stand-in for WMI, which Linux lacks: it answers "SELECT * FROM <class>" and class paths with
' the instances listed in the text file that WMI_REPOSITORY names. A line [ClassName] begins an
' instance, and Name=Value lines below it give its properties.

Public Class ObjectQuery
    Public ReadOnly Property QueryString As String

    Public Sub New(ByVal query As String)
        QueryString = query
    End Sub
End Class

Public Class ManagementObjectSearcher
    Private ReadOnly query As String

    Public Sub New(ByVal query As ObjectQuery)
        Me.New(query.QueryString)
    End Sub

    Public Sub New(ByVal query As String)
        Me.query = query
    End Sub

    ''' <summary>
    ''' Only the last word of the query is taken as the class name, so a WHERE clause is ignored,
    ''' unlike WMI, which filters instances by it.
    ''' </summary>
    Public Function [Get]() As ManagementObjectCollection
        'The class is the last word of the query
        Return ManagementObjectCollection.Read(query.Trim().Split(" "c).Last())
    End Function
End Class

Public Class ManagementClass
    Private ReadOnly path As String

    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Function GetInstances() As ManagementObjectCollection
        Return ManagementObjectCollection.Read(path)
    End Function
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)

    Friend Shared Function Read(ByVal className As String) As ManagementObjectCollection
        Dim result As New ManagementObjectCollection
        Dim file As String = Environment.GetEnvironmentVariable("WMI_REPOSITORY")
        If String.IsNullOrEmpty(file) OrElse Not System.IO.File.Exists(file) Then Return result

        Dim current As ManagementObject = Nothing
        For Each line As String In System.IO.File.ReadAllLines(file)
            line = line.Trim()
            Dim pos As Integer = line.IndexOf("="c)
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                current = Nothing
                If String.Equals(line.Substring(1, line.Length - 2), className, StringComparison.OrdinalIgnoreCase) Then
                    current = New ManagementObject
                    result.Add(current)
                End If
            ElseIf current IsNot Nothing AndAlso pos > 0 Then
                current.values(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
            End If
        Next
        Return result
    End Function
End Class

Public Class ManagementObject
    Friend ReadOnly values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return Properties(name).Value
        End Get
    End Property

    ''' <summary>
    ''' A property that the instance lacks gives a PropertyData whose Value is Nothing here, unlike
    ''' WMI, which throws a ManagementException; values are also always strings.
    ''' </summary>
    Public ReadOnly Property Properties(ByVal name As String) As PropertyData
        Get
            Dim value As String = Nothing
            values.TryGetValue(name, value)
            Return New PropertyData(value)
        End Get
    End Property
End Class

Public Class PropertyData
    Public ReadOnly Property Value As Object

    Friend Sub New(ByVal value As Object)
        Me.Value = value
    End Sub
End Class
