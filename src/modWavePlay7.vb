Module modWavePlay7

Public Function fnSoundPlay(ByVal FilePath As String) As Boolean
    On Error GoTo Err_Handler
    
    'Check to be sure this is a wave file...
    Dim FileExtension As String = Trim(Right(FilePath, 4))
    If LCase(FileExtension) <> ".wav" Then GoTo Err_Handler

    'Make sure the letters are all lower case...
    Dim NewFilePath As String = LCase(FilePath)

    'This proxy is to "last resort play" if the default .WAV file player has been disabled...
    Dim DefaultPlayerName As String = "explorer.exe"
    Dim PlayerCommandLine As String = DefaultPlayerName & " """ & NewFilePath & """"

    ' --- Let windows handle playing this file...
    Call Shell(PlayerCommandLine, AppWinStyle.MaximizedFocus)

    ' --- Return true when everything worked...
    fnSoundPlay = True
    Exit Function

Err_Handler:
    On Error Resume Next
    fnSoundPlay = False
    Exit Function
    
End Function

End Module
