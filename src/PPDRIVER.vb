'The program's handle on the PPDS driver: where its interfaces are and the connections to them
Public Class PPDRIVER
    Dim caeaddress As String
    Dim caeport As Integer
    Dim ioaddress As String
    Dim ioport As Integer
    ''' <summary>
    ''' connect receives each field of interfaces ByRef and stores the new connection there, so
    ''' getinterfaces and disconnectinterfaces see what connectinterfaces opened.
    ''' </summary>
    Dim interfaces As PPDSInterfaces

    Public Sub registerCAEinterface(ByVal address As String, ByVal port As Integer)
        caeaddress = address
        caeport = port
    End Sub
    Public Sub registerIOinterface(ByVal address As String, ByVal port As Integer)
        ioaddress = address
        ioport = port
    End Sub
    ''' <summary>
    ''' Interfaces are tried in the order CAE, IO, MON; for example, connectinterfaces(True, False,
    ''' False) with the CAE port listening gives "CAE:OK,IO:NA,MON:NA".
    ''' </summary>
    Public Function connectinterfaces(ByVal cae As Boolean, ByVal io As Boolean, ByVal mon As Boolean) As String
        'report each interface as NA (not asked), OK (connected) or ERR (refused)
        Return "CAE:" & connect(interfaces.CAEIF, cae, caeaddress, caeport) & _
               ",IO:" & connect(interfaces.IOIF, io, ioaddress, ioport) & _
               ",MON:" & connect(interfaces.MONIF, mon, Nothing, 0)
    End Function
    ''' <summary>
    ''' Only a SocketException becomes ERR, and commif is assigned only after the constructor
    ''' succeeds, so a refused or unasked interface keeps its previous value.
    ''' </summary>
    Private Function connect(ByRef commif As PPDCommThread, ByVal asked As Boolean, ByVal address As String, ByVal port As Integer) As String
        If Not asked Then Return "NA"
        Try
            commif = New PPDCommThread(address, port)
            Return "OK"
        Catch ex As SocketException
            Return "ERR"
        End Try
    End Function
    Public Function getinterfaces() As PPDSInterfaces
        Return interfaces
    End Function
    Public Sub disconnectinterfaces()
        ' Interfaces never connected are still Nothing and are skipped; close waits for each
        ' reader thread to end.
        For Each commif As PPDCommThread In New PPDCommThread() {interfaces.CAEIF, interfaces.IOIF, interfaces.MONIF}
            If commif IsNot Nothing Then commif.close()
        Next
    End Sub
End Class
