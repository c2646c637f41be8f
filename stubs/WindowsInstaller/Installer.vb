' Stand-in for the Windows Installer automation object (ProgId "WindowsInstaller.Installer"), which
' CreateObject finds in the program's folder. Only the members SetupLauncher calls: SummaryInformation
' opens the package as the OLE compound file it is and reads its summary information property set.
<ProgId("WindowsInstaller.Installer")>
Public Class Installer
    Public Function SummaryInformation(packagePath As String) As SummaryInfo
        Using root = OpenMcdf.RootStorage.OpenRead(packagePath)
            Using stream = root.OpenStream(ChrW(5) & "SummaryInformation"), data As New MemoryStream()
                stream.CopyTo(data)
                Return New SummaryInfo(data.ToArray())
            End Using
        End Using
    End Function
End Class

''' <summary>A property set stream: a header naming the offset of its first section, then that
''' section's size, its count of properties, the (id, offset) pairs and the typed values.</summary>
Public Class SummaryInfo
    Private ReadOnly Data As Byte()

    Public Sub New(data As Byte())
        Me.Data = data
    End Sub

    ''' <summary>The value of property pid, or Nothing when the set doesn't hold it.</summary>
    Public ReadOnly Property [Property](pid As Integer) As Object
        Get
            Dim section As Integer = BitConverter.ToInt32(Data, 44)
            Dim count As Integer = BitConverter.ToInt32(Data, section + 4)
            For i As Integer = 0 To count - 1
                If BitConverter.ToInt32(Data, section + 8 + i * 8) = pid Then
                    Dim value As Integer = section + BitConverter.ToInt32(Data, section + 12 + i * 8)
                    Select Case BitConverter.ToUInt16(Data, value)
                        Case 2 ' VT_I2
                            Return BitConverter.ToInt16(Data, value + 4)
                        Case 3 ' VT_I4
                            Return BitConverter.ToInt32(Data, value + 4)
                        Case 30 ' VT_LPSTR: byte count with the closing zero, then the text
                            Return Text.Encoding.Default.GetString(Data, value + 8, BitConverter.ToInt32(Data, value + 4)).TrimEnd(ChrW(0))
                    End Select
                End If
            Next
            Return Nothing
        End Get
    End Property
End Class
