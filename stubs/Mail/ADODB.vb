' Stands in for the COM library ADODB (Microsoft ActiveX Data Objects), its Stream only: the stream
' a CDO.Message hands out to be loaded with a message file.

Namespace ADODB

    Public Enum StreamTypeEnum
        adTypeText = 2
    End Enum

    ''' <summary>Bytes in memory; Flush hands them to the object that gave out the stream.</summary>
    Public Class Stream

        Private data As Byte() = New Byte() {}
        Private ReadOnly onFlush As Action(Of Byte())

        Friend Sub New(ByVal onFlush As Action(Of Byte()))
            Me.onFlush = onFlush
        End Sub

        Public Property Type As StreamTypeEnum = StreamTypeEnum.adTypeText

        ''' <summary>Replaces the contents with the bytes of a file.</summary>
        Public Sub LoadFromFile(ByVal FileName As String)
            data = File.ReadAllBytes(FileName)
        End Sub

        ''' <summary>Commits the contents to the owner (a CDO.Message parses them).</summary>
        Public Sub Flush()
            If onFlush IsNot Nothing Then onFlush(data)
        End Sub

    End Class

End Namespace
