Imports System.Runtime.Serialization

''' <summary>
''' Lets the sync's BinaryFormatter build only the types the sync itself serializes: the
''' descriptor lists, the lists of record IDs (and product skus) and the lists of records
''' (object arrays of database values). Any other type is refused.
''' </summary>
Friend Class nsDBSerializationBinder
    Inherits SerializationBinder

    Private Shared ReadOnly AllowedTypes As Type() = {GetType(nsDBDescriptor), GetType(Guid),
        GetType(List(Of nsDBDescriptor)), GetType(List(Of List(Of nsDBDescriptor))),
        GetType(List(Of String)), GetType(List(Of List(Of String))),
        GetType(List(Of Object)), GetType(List(Of List(Of Object)))}

    Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        Dim allowed As Type = Type.GetType(typeName & ", " & assemblyName)
        If Array.IndexOf(AllowedTypes, allowed) < 0 Then
            Throw New SerializationException("Type " & typeName & " is not allowed in a sync message.")
        End If
        Return allowed
    End Function
End Class
