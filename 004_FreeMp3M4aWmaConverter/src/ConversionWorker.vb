Imports System.Threading

Public NotInheritable Class ConversionWorker

    Private _converter As avLib.converter
    ''' <summary>
    ''' Nothing until a thread is created; one per worker.
    ''' </summary>
    Private _thread As Thread

End Class
