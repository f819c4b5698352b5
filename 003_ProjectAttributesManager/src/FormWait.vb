''' <summary>
''' Wait window shown while the program loads and saves. Label2 holds the message, PictureBox1 is
''' the progress bar whose Width the callers grow from 0 up to iMaxProgress.
''' </summary>
Public Class FormWait

End Class
