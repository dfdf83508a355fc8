' Drives a USB guiding interface from a Windows form. Connecting finds the device by its
' description string, opens it and flashes each output once. After that, four direction buttons
' toggle output bits that are written to the device as one byte. The field m_buttonsValue holds
' the combined bits, and each button's colour records whether its bit is on. A test mode starts a
' background thread that cycles the four outputs one at a time, with a delay set by the track bar,
' while the manual buttons are disabled; stopping the test or closing the form waits for that
' thread to end.
Partial Class Form1
    Inherits System.Windows.Forms.Form


    Dim m_RegKey As String = "HKEY_CURRENT_USER\Software\MiteZo\USBGuider"
    Dim m_RegVal_Longitude As String = "Longitude"
    Dim m_RegVal_Latitude As String = "Latitude"
    Dim m_RegVal_Trace As String = "Trace"


    ''' <summary>
    ''' Bit mask of the directions currently switched on, written whole to the device: east
    ''' &amp;H10, west &amp;H20, north &amp;H40, south &amp;H80. With north and east on it holds
    ''' &amp;H50 (80). The bits never overlap, so the sum stays at most &amp;HF0 (240) and fits the
    ''' Byte each handler converts it to.
    ''' </summary>
    Dim m_buttonsValue As Integer = 0


    Dim m_driverVersion As String = "1.0.6"
    Dim m_Tester As Boolean
    Private G_DurationRA As Integer
    Private G_DirectionRA As Integer
    Private G_DurationDEC As Integer
    Private G_DirectionDEC As Integer
    Dim m_tracelog As String = ""
    Dim m_SlewSettleTime As Integer = 0 'settle time after a slew

    Const m_maxspeed As Integer = 500

    ''' <summary>
    ''' Delay in milliseconds for each step of the test cycle. It starts at m_maxspeed and is
    ''' recomputed from the track bar.
    ''' </summary>
    Dim m_speed As Integer = m_maxspeed
    Dim m_latitude As Double = 0
    Dim m_longitude As Double = 0
    Dim m_guiderate As Double = 0

    Private HR As Double 'in radians
    Private DD As Double 'in radians
    Private DY As Double
    Private YY As Double
    Private MM As Double
    Private GR As Double
    Private JD As Double
    Private JD2 As Double
    Private T As Double
    Private SS As Double
    Private ST As Double
    Private GSTH As Double
    Private GSTM As Double
    Private GSTS As Double
    Private SA As Double
    Private HSL As Double
    Private Polaris As Double
    Private d As Date
    Private TSH As Integer
    Private TSM As Integer
    Private TSS As Integer
    Dim FTrace As System.Diagnostics.Trace

    Dim m_Deconnexion As Boolean = False
    Dim m_Connected As Boolean = False
    Dim m_Trace As Boolean

    Dim My_FT_Status As Integer
    Dim My_FT_Handle As Integer

    Dim TrdLEDS As Threading.Thread

    Private Shared s_csDriverID As String = "ASCOM.UsbGuider.Telescope"
    Private Shared s_csDriverDescription As String = "MiteZo' UsbGuider 1.0 Interface"


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Until a device is connected, the direction and test buttons stay disabled, so no byte is
        ' written before a handle has been opened.
        LabStatus.Text = "Déconnecté"
        ButNord.Enabled = False
        ButSud.Enabled = False
        TestButton.Enabled = False
        ButEst.Enabled = False
        ButOuest.Enabled = False

    End Sub

    Private Sub Connectbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Connectbutton.Click
        ' Toggles through the Connected property. A failed search leaves it False, so the label
        ' and buttons below show the outcome rather than the request.
        If Connected = True Then
            Connected = False
        Else
            Connected = True
        End If

        If Connected = True Then
            Connectbutton.Text = "Deconnect"
            LabStatus.Text = "Interface détectée et connectée !"
        Else
            Connectbutton.Text = "Connect"
            LabStatus.Text = "Interface déconnectée ou introuvable..."
        End If

        ' Reads the field the setter actually set, so the buttons stay disabled when no matching
        ' device was found.
        ButNord.Enabled = m_Connected
        ButSud.Enabled = m_Connected
        TestButton.Enabled = m_Connected
        ButEst.Enabled = m_Connected
        ButOuest.Enabled = m_Connected


    End Sub

    Public Property Connected() As Boolean


        Get
            Return m_Connected
        End Get
        Set(ByVal value As Boolean)

            Dim nbrdev As Integer
            Dim unnumero As Integer

            Dim ToWrite As Byte
            Dim Written As Integer


            Dim TextFIFO As String


            If value = True Then

                ' Counts attached devices. Any nonzero status counts as failure and ends the
                ' attempt before m_Connected is touched.
                My_FT_Status = FT_GetNumberOfDevices(nbrdev, vbNullChar, &H80000000)

                If My_FT_Status Then
                    MsgBox("Impossible de trouver l'interface USB-Guider (1)")
                    Return
                End If

                unnumero = 0
                m_Connected = False
                ' Walks device indices until one with an accepted description is opened. An index
                ' whose serial or description query fails, or whose description does not match, is
                ' skipped by advancing unnumero.
                While unnumero < nbrdev And m_Connected = False
                    ' The handle is reset and closed before each index is queried, so a handle
                    ' from a previous attempt is not left open when another device is opened.
                    Reset_USB_Device()
                    Close_USB_Device(My_FT_Handle)

                    ' Reset variables each time around the loop in case we find a device but can't find it's description.
                    TextFIFO = Space(64)
                    ' The serial query only checks that the index answers; the buffer is then
                    ' refilled with the description.
                    My_FT_Status = FT_GetDeviceString(unnumero, TextFIFO, FT_LIST_BY_INDEX Or FT_OPEN_BY_SERIAL_NUMBER)
                    If My_FT_Status <> FT_OK Then
                        unnumero = unnumero + 1
                    Else
                        TextFIFO = Space(64)
                        My_FT_Status = FT_GetDeviceString(unnumero, TextFIFO, FT_LIST_BY_INDEX Or FT_OPEN_BY_DESCRIPTION)
                        If My_FT_Status <> FT_OK Then
                            unnumero = unnumero + 1
                        Else

                            ' The buffer is filled as a null-terminated string. Keeping the text
                            ' before the first Chr(0) gives, for example, "USB-Guider 1.0", which
                            ' the Select Case compares exactly.
                            FT_Description = Strings.Left(TextFIFO, InStr(1, TextFIFO, Chr(0)) - 1)
                            Select Case FT_Description
                                Case "DLP-USB245M", "USB-Guider 1.0", "USB-Guider 3.0"

                                    My_FT_Status = FT_OpenByDescription(FT_Description, FT_OPEN_BY_DESCRIPTION, My_FT_Handle)

                                    If My_FT_Status <> FT_OK Then
                                        MsgBox("Failed to open device.")
                                        Return
                                    End If

                                    ' Sets all bits of the &HFF mask so every output line can be
                                    ' driven. It then pulses east, north, west and south, 300 ms
                                    ' each, in the same order the test thread uses, and finally
                                    ' writes 0 so no direction stays on.
                                    My_FT_Status = FT_SetBitMode(My_FT_Handle, &HFF, 1)

                                    ToWrite = &H10
                                    FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
                                    Call Sleep(300)

                                    ToWrite = &H40
                                    FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
                                    Call Sleep(300)

                                    ToWrite = &H20
                                    FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
                                    Call Sleep(300)

                                    ToWrite = &H80
                                    FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
                                    Call Sleep(300)


                                    ToWrite = 0
                                    FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)

                                    MsgBox("Interface USB-Guider branchée et fonctionnelle (" & unnumero & ")")

                                    ' Setting this ends the While loop, with the device left open
                                    ' on My_FT_Handle for the direction handlers.
                                    m_Connected = True

                                Case Else
                                    unnumero = unnumero + 1

                            End Select
                        End If
                    End If

                End While

                value = m_Connected

            Else

                ' Disconnecting closes the handle and clears the flag. The test thread's loop also
                ' ends at its next check.
                m_Deconnexion = True
                Close_USB_Device(My_FT_Handle)
                m_Connected = False

            End If
        End Set
    End Property

    Private Sub ButNord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButNord.Click

        Dim Written As Integer


        ' The back colour decides the direction of the toggle. Green means bit &H40 is already in
        ' m_buttonsValue, so it is subtracted and the colour restored; otherwise it is added.
        ' Example: with east on (&H10), pressing north writes &H50.
        If Me.ButNord.BackColor = Color.LightGreen Then

            m_buttonsValue = m_buttonsValue - &H40
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            ' Storing the Byte back keeps the field equal to what the device last received.
            m_buttonsValue = ToWrite
            Me.ButNord.BackColor = SystemColors.Control

            Me.ButNord.UseVisualStyleBackColor = True

        Else

            m_buttonsValue = m_buttonsValue + &H40

            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite

            Me.ButNord.BackColor = Color.LightGreen

        End If

    End Sub

    Private Sub ButSud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButSud.Click

        Dim Written As Integer


        ' Same toggle as north, with bit &H80. With north and south both on, the byte written is
        ' &HC0 (192).
        If Me.ButSud.BackColor = Color.LightGreen Then

            m_buttonsValue = m_buttonsValue - &H80
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite

            Me.ButSud.BackColor = SystemColors.Control

            Me.ButSud.UseVisualStyleBackColor = True

        Else
            m_buttonsValue = m_buttonsValue + &H80
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite

            Me.ButSud.BackColor = Color.LightGreen

        End If

    End Sub

    Private Sub ButEst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButEst.Click
        Dim Written As Integer

        ' East and west use OrangeRed as their on colour, with bits &H10 and &H20. The test
        ' compares against the same colour the Else branch sets, so the two must stay identical.
        If Me.ButEst.BackColor = Color.OrangeRed Then
            m_buttonsValue = m_buttonsValue - &H10
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite

            Me.ButEst.BackColor = SystemColors.Control

            Me.ButEst.UseVisualStyleBackColor = True

        Else
            m_buttonsValue = m_buttonsValue + &H10
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite

            Me.ButEst.BackColor = Color.OrangeRed

        End If

    End Sub

    Private Sub ButOuest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOuest.Click

        Dim Written As Integer


        ' Turning west off from &H70 (west, east and north on) writes &H50.
        If Me.ButOuest.BackColor = Color.OrangeRed Then
            m_buttonsValue = m_buttonsValue - &H20
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite

            Me.ButOuest.BackColor = SystemColors.Control

            Me.ButOuest.UseVisualStyleBackColor = True

        Else
            m_buttonsValue = m_buttonsValue + &H20
            Dim ToWrite As Byte = m_buttonsValue
            FT_Write_Bytes(My_FT_Handle, ToWrite, 1, Written)
            m_buttonsValue = ToWrite
            Me.ButOuest.BackColor = Color.OrangeRed

        End If

    End Sub

    Private Sub SubTrdLEDS()

        Dim unetat As Byte
        Dim Written As Integer


        ' The condition is only checked at the top, so after Stop or a disconnect the current
        ' four-step cycle still runs to its end. That can take up to 4 x m_speed ms.
        ' The buttons are lit on the UI thread with BeginInvoke: Invoke would wait for the UI
        ' thread, which Stop and the form's closing hold while they wait for this thread to end.
        While m_Tester And m_Connected

            ' Each step writes one bit alone, ignoring m_buttonsValue, so only one output is on at
            ' a time: &H10, &H40, &H20, &H80 in turn.
            unetat = &H10
            FT_Write_Bytes(My_FT_Handle, unetat, 1, Written)

            ButEst.BeginInvoke(New MethodInvoker(Sub() ButEst.BackColor = Color.OrangeRed))
            Sleep(m_speed)
            ButEst.BeginInvoke(New MethodInvoker(Sub()
                                                     ButEst.BackColor = SystemColors.Control
                                                     ButEst.UseVisualStyleBackColor = True
                                                 End Sub))


            unetat = &H40
            FT_Write_Bytes(My_FT_Handle, unetat, 1, Written)
            ButNord.BeginInvoke(New MethodInvoker(Sub() ButNord.BackColor = Color.LightGreen))
            Sleep(m_speed)
            ButNord.BeginInvoke(New MethodInvoker(Sub()
                                                      ButNord.BackColor = SystemColors.Control
                                                      ButNord.UseVisualStyleBackColor = True
                                                  End Sub))

            unetat = &H20
            FT_Write_Bytes(My_FT_Handle, unetat, 1, Written)
            ButOuest.BeginInvoke(New MethodInvoker(Sub() ButOuest.BackColor = Color.OrangeRed))
            Sleep(m_speed)
            ButOuest.BeginInvoke(New MethodInvoker(Sub()
                                                       ButOuest.BackColor = SystemColors.Control
                                                       ButOuest.UseVisualStyleBackColor = True
                                                   End Sub))

            unetat = &H80
            FT_Write_Bytes(My_FT_Handle, unetat, 1, Written)
            ButSud.BeginInvoke(New MethodInvoker(Sub() ButSud.BackColor = Color.LightGreen))
            Sleep(m_speed)
            ButSud.BeginInvoke(New MethodInvoker(Sub()
                                                     ButSud.BackColor = SystemColors.Control
                                                     ButSud.UseVisualStyleBackColor = True
                                                 End Sub))

        End While

        ' Clears every output when the loop ends, which matches the reset of m_buttonsValue to 0
        ' in TestButton_Click.
        unetat = &H0
        FT_Write_Bytes(My_FT_Handle, unetat, 1, Written)

    End Sub
    Private Sub TestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestButton.Click
        If m_Tester = True Then
            ' The thread finishes its current cycle and clears the outputs before the buttons come
            ' back, so a direction clicked next neither meets a colour the cycle set nor is cleared.
            m_Tester = False
            TrdLEDS.Join()
            TestButton.Text = "Tester"

            Connectbutton.Enabled = True
            ButNord.Enabled = True
            ButEst.Enabled = True
            ButOuest.Enabled = True
            ButSud.Enabled = True
            ' The thread's last write was 0 and it restored the colours, so the mask is reset to
            ' agree with both the device and the buttons.
            m_buttonsValue = 0

        Else

            m_Tester = True
            Connectbutton.Enabled = False
            ButNord.Enabled = False
            ButEst.Enabled = False
            ButOuest.Enabled = False
            ButSud.Enabled = False
            ' A new thread is created for each run because a finished Thread cannot be restarted.
            ' IsBackground keeps it from holding the process open.
            TrdLEDS = New Threading.Thread(AddressOf SubTrdLEDS)
            TrdLEDS.IsBackground = True
            TrdLEDS.Start()

            TestButton.Text = "Stop"
        End If

    End Sub

    ''' <summary>
    ''' The test sequence lights the buttons through their window handles, so it ends its cycle
    ''' as on Stop before the form and its handles are gone.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        m_Tester = False
        ' TrdLEDS is Nothing if the test was never started. Joining a thread that has already
        ' ended returns at once.
        If TrdLEDS IsNot Nothing Then TrdLEDS.Join()
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' Higher track bar values shorten each step. Value 1 gives 500 ms; value 3 gives 500 / 3 =
        ' 166.67, which becomes 167 on conversion to Integer.
        m_speed = m_maxspeed / TrackBar1.Value
    End Sub

End Class
