' Stand-in for WaveGenix.AudioPlayer, the outside four-track preview player frmMain drives.
' No sound device here: it keeps each track's file, volume, transport state and position, sounds
' nothing and locks no file (it only keeps the path). Index -1 means every track.
Namespace Global.WaveGenix

    Public Class AudioPlayer

        Private Enum Transport
            Stopped
            Playing
            Paused
        End Enum

        Private Class Track
            Public Path As String
            Public Volume As Double = 1
            Public State As Transport = Transport.Stopped
            Public Looping As Boolean
            Public Position As Long
        End Class

        ' A destroyed track leaves Nothing in its place, so the other indices stay valid.
        Private ReadOnly tracks As New List(Of Track)

        ' Tracks that index names: all live ones for -1, else the one live track, else none.
        Private Function Pick(index As Integer) As List(Of Track)
            If index = -1 Then Return tracks.FindAll(Function(t) t IsNot Nothing)
            Dim found As New List(Of Track)
            If index >= 0 AndAlso index < tracks.Count AndAlso tracks(index) IsNot Nothing Then found.Add(tracks(index))
            Return found
        End Function

        ' Returns the new track's index, or -1 when the file is missing. A slot that is a valid
        ' index is replaced; -1 adds a track.
        Public Function AudioObjectCreate(owner As IntPtr, path As String, slot As Integer) As Integer
            If Not IO.File.Exists(path) Then Return -1
            Dim t As New Track With {.Path = path}
            If slot >= 0 AndAlso slot < tracks.Count Then
                tracks(slot) = t
                Return slot
            End If
            tracks.Add(t)
            Return tracks.Count - 1
        End Function

        Public Function AudioObjectDestroy(index As Integer) As Boolean
            If index = -1 Then
                tracks.Clear()
                Return True
            End If
            If Pick(index).Count = 0 Then Return False
            tracks(index) = Nothing
            Return True
        End Function

        Public Sub AudioTransportPlay(index As Integer, [loop] As Boolean)
            For Each t In Pick(index)
                t.State = Transport.Playing
                t.Looping = [loop]
            Next
        End Sub

        Public Sub AudioTransportPause(index As Integer)
            For Each t In Pick(index)
                t.State = Transport.Paused
            Next
        End Sub

        ' Stops without rewinding; AudioPositionSet rewinds.
        Public Sub AudioTransportStop(index As Integer)
            For Each t In Pick(index)
                t.State = Transport.Stopped
            Next
        End Sub

        ' Lines the tracks up in time. Positions here never advance, so they are already in line.
        Public Sub AudioTransportSynch()
        End Sub

        ' The volume of the track, 0 for no such track (for -1, the first live track's).
        Public Function AudioSettingsVolumeGet(index As Integer) As Double
            Dim found = Pick(index)
            If found.Count = 0 Then Return 0
            Return found(0).Volume
        End Function

        Public Function AudioSettingsVolumeSet(index As Integer, volume As Double) As Boolean
            Dim found = Pick(index)
            For Each t In found
                t.Volume = volume
            Next
            Return found.Count > 0
        End Function

        Public Sub AudioPositionSet(index As Integer, pos As Long)
            For Each t In Pick(index)
                t.Position = pos
            Next
        End Sub

        ' For -1, whether any track plays.
        Public Function AudioStatusIsPlaying(index As Integer) As Boolean
            Return Pick(index).Exists(Function(t) t.State = Transport.Playing)
        End Function

    End Class

End Namespace
