' Stand-in for Windows Management Instrumentation: the part of System.Management that getInfo calls.
' Mono's System.Management throws NotImplementedException from ManagementObjectSearcher.Get, so this
' assembly answers "Select * From Win32_NetworkAdapter" from this machine's /sys/class/net: one
' object per network interface, with MACAddress as WMI gives it ("52:54:00:12:34:56", Nothing for an
' interface without a hardware address such as the loopback) and Description.

Namespace System.Management

    Public Class ManagementObject
        Implements IDisposable

        Private ReadOnly m_Properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' An unknown property name returns Nothing here. The real ManagementBaseObject indexer
        ''' throws a ManagementException instead.
        ''' </summary>
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Dim value As Object = Nothing
                m_Properties.TryGetValue(propertyName, value)
                Return value
            End Get
        End Property

        Friend Sub SetValue(propertyName As String, value As Object)
            m_Properties(propertyName) = value
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable(Of ManagementObject)

        Private ReadOnly m_Objects As New List(Of ManagementObject)

        Friend Sub New(objects As IEnumerable(Of ManagementObject))
            m_Objects.AddRange(objects)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ManagementObject) Implements IEnumerable(Of ManagementObject).GetEnumerator
            Return m_Objects.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly m_Query As String = ""

        Public Sub New()
        End Sub

        Public Sub New(queryString As String)
            m_Query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            ' Any other query throws NotSupportedException here, whereas the real searcher runs
            ' any WQL query.
            If Not m_Query.Trim().Equals("Select * From Win32_NetworkAdapter", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only ""Select * From Win32_NetworkAdapter"" is answered: " & m_Query)
            End If
            Dim adapters As New List(Of ManagementObject)
            For Each folder In Directory.GetDirectories("/sys/class/net").OrderBy(Function(d) d)
                Dim adapter As New ManagementObject
                Dim name = Path.GetFileName(folder)
                Dim address = ReadValue(Path.Combine(folder, "address")).ToUpperInvariant()
                adapter.SetValue("Description", name)
                If address <> "" AndAlso address.Replace(":", "").Trim("0"c) <> "" Then adapter.SetValue("MACAddress", address)
                adapters.Add(adapter)
            Next
            Return New ManagementObjectCollection(adapters)
        End Function

        Private Shared Function ReadValue(fileName As String) As String
            Try
                Return File.ReadAllText(fileName).Trim()
            Catch ex As IOException
                Return ""
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
