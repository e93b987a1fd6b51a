Imports System.Runtime.InteropServices

''' <summary>
''' Reads the dongle through the lc1 DLL and builds a display string from its developer number and
''' serial bytes.
''' </summary>
Class cDongle
    Private Structure LC_hardware_info
        Public lDeveloperNumber As Integer      ' Herstellernummer von SafeNet
        ''' <summary>
        ''' Marshalled inline as exactly 8 bytes, so the array needs 8 elements before the call.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)> Public bSerialNumber() As Byte       ' Seriennummer des Dongles ( 8 Bytes )
        Public lSetDate As Integer              ' Produktionsdatum
        Public lReservation As Integer          ' reservierte Werte
    End Structure

    Private m_bDllInvalid As Boolean

    ' --------------------------------------------------------------------------------------
    ' die (im standard-C-Format von SafeNet gegebenen) Prototypen der DLL-Funktionen
    ' --------------------------------------------------------------------------------------
    Private Declare Function LC_open Lib "lc1" (ByVal vendor As Integer, ByVal index As Integer, ByRef handle As Integer) As Integer
    Private Declare Function LC_close Lib "lc1" (ByVal handle As Integer) As Integer
    Private Declare Function LC_get_hardware_info Lib "lc1" (ByVal handle As Integer, ByRef info As LC_hardware_info) As Integer

    Public Sub New()
        m_bDllInvalid = False
    End Sub

    ' --------------------------------------------------------------------------------------
    ' Funktion: Public Function GetSerialNumber() As String
    '
    ' Beschreibung: Seriennummer des Dongles bestimmen
    '
    ' --------------------------------------------------------------------------------------

    Public Function GetSerialNumber() As String
        Dim hwInfo As LC_hardware_info, handle As Long, cnt As Long, errh As Long

        GetSerialNumber = ""    ' Keine Seriennummer gefunden

        If m_bDllInvalid = True Then Exit Function

        ' Normale Dongles öffnen (Hersteller SafeNet)
        Try
            errh = LC_open(&H37393631, 0, handle)
        Catch ex As DllNotFoundException
            m_bDllInvalid = True
            Exit Function
        End Try
        ' Each open runs only if the previous one failed. The handle of the one that succeeds is
        ' used below. If all three fail, the result stays empty.
        If errh <> 0 Then
            ' Demo-Dongles öffnen (Hersteller SafeNet)
            errh = LC_open(&H44454D4F, 0, handle)
            If errh <> 0 Then
                ' Zur Kompatibilitaet den vorhergehenden Aufruf nochmals mit Parameter 0 ausfuehren
                errh = LC_open(0, 0, handle)
                If errh <> 0 Then
                    ' falsche Kartennummer, fehlender Treiber,falsch angeschlossen??? oder Dongle veraltet.
                    Exit Function
                End If
            End If
        End If

        ' Initialisierung der Hardwareinfo
        ReDim hwInfo.bSerialNumber(7)

        ' eindeutige Seriennummer holen und zusammenstellen

        errh = LC_get_hardware_info(handle, hwInfo)
        If errh <> 0 Then
            errh = LC_close(handle)
            Exit Function
        End If

        ' Für manche Anwendungen ist es notwendig zu erkennen, ob es sich um einen sicheren SafeNet Dongle
        ' handelt. z.B. Hersteller SafeNet = 0x37393631 (7961).

        GetSerialNumber = Long2String(hwInfo.lDeveloperNumber)
        ' Only these two exact prefixes are replaced. Any other developer number keeps its
        ' converted text.
        Select Case GetSerialNumber
            Case "7961"
                GetSerialNumber = "Ralvibex01"
            Case "DEMO"
                GetSerialNumber = "Demo_"
        End Select

        cnt = 0

        Do
            ' Appends all 8 bytes as characters, zero bytes included, so a read serial always adds
            ' 8 characters.
            GetSerialNumber = GetSerialNumber + Chr(hwInfo.bSerialNumber(cnt))
            cnt = cnt + 1
        Loop While cnt <= 7

        errh = LC_close(handle)
    End Function

    ''' <summary>
    ''' Turns a number into its bytes, most significant first. For example, &amp;H4142 gives "AB".
    ''' Zero or negative gives an empty string.
    ''' </summary>
    Private Function Long2String(ByVal l As Long) As String
        Dim s As String = ""

        While l > 0
            s = Chr(l And &HFF&) & s
            l = l \ 256
        End While

        Return s
    End Function

    Private Function String2Long(ByVal s As String) As Long
        Dim l As Long
        Dim i As Long

        l = 0
        For i = 1 To Len(s)
            l = l * 256 + Asc(Mid(s, i, 1))
        Next

        String2Long = l
    End Function

End Class
