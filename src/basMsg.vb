''' <summary>
''' Turns a MSG code into a modal message box shown over the main form and returns the button the
''' user pressed. SubMsg picks the text, buttons and icon for the code in one Select Case, then
''' activates Main_Renamed and shows the box with that form as owner. Only the two confirmation
''' codes, PREMIT_SEND and PREMIT_READ, offer Yes and No, so only for them does the returned
''' DialogResult carry a real choice; every other code shows a single OK button.
''' </summary>
Module basMsg

    ''' <summary>
    ''' Members take the values 0 through 12 in declared order, so UNABLECONNECT is 0 and
    ''' CAUTION_WRITING_BOOT is 12.
    ''' </summary>
    Enum MSG As Integer
        UNABLECONNECT
        PREMIT_SEND
        COMPLETE_SEND
        FAIL
        NO_FILES
        CANT_FOUND_FILES
        CANT_FOUND_FOLDER
        CANT_FOUND_COM_PORT
        PACKAGE_UNMATCH
        PREMIT_READ
        COMPLETE_READ
        VERIFY_ERROR
        CAUTION_WRITING_BOOT
    End Enum

    Public Function SubMsg(ByRef intMsg As MSG, ByRef strMsg As String) As DialogResult

        Dim intBut As MessageBoxButtons
        Dim intIcn As MessageBoxIcon
        Dim strCaption As String
        Select Case intMsg
            Case MSG.UNABLECONNECT
                ' vbCr starts a new line inside the message text, so this message shows as two
                ' lines.
                strCaption = "Unable to connect to Digital Wireless." & vbCr & _
                "Please be sure of the port number."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.PREMIT_SEND
                ' With YesNo, callers get DialogResult.Yes or DialogResult.No and should go ahead
                ' with the write only on Yes.
                strCaption = "Are you sure you want to write checked rom data?"
                intBut = MessageBoxButtons.YesNo
                intIcn = MessageBoxIcon.Question
            Case MSG.COMPLETE_SEND
                strCaption = "Update is successfull."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Information
            Case MSG.FAIL
                strCaption = "Update is faild." & vbCr & _
                "Please turn off the Digital Wireless and retry."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.NO_FILES
                strCaption = "Required files are not found."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.CANT_FOUND_COM_PORT
                strCaption = "A port of the proposed name does not exist."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.CANT_FOUND_FILES
                strCaption = "A file of the proposed name does not exist."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.CANT_FOUND_FOLDER
                strCaption = "A directory of the proposed name does not exist."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.PACKAGE_UNMATCH
                strCaption = "Detected device is not match with selected package."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.PREMIT_READ
                ' The read confirmation works the same way as PREMIT_SEND: only Yes means go
                ' ahead.
                strCaption = "Are you sure you want to read checked rom data?"
                intBut = MessageBoxButtons.YesNo
                intIcn = MessageBoxIcon.Question
            Case MSG.COMPLETE_READ
                strCaption = "Read rom data is complete." & vbCr & _
                "Raed data are saved into the app folder."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Information
            Case MSG.VERIFY_ERROR
                strCaption = "Verify error are detected."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Error
            Case MSG.CAUTION_WRITING_BOOT
                strCaption = "Boot Writing functions was chosen. Please be careful."
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.Information

            ' Each of the 13 members has its own case, so this branch runs only for an integer
            ' outside 0–12 cast to MSG, such as 13, and shows a single-space text with no icon.
            Case Else
                strCaption = " "
                intBut = MessageBoxButtons.OK
                intIcn = MessageBoxIcon.None

        End Select
        ' Bringing the main form forward first makes the modal box, which that form owns, appear
        ' on top of it.
        Main_Renamed.Activate()
        ' strCaption becomes the message text; the window title is always STR_CAPTION.
        Dim ret As DialogResult = MessageBox.Show(Main_Renamed, strCaption, STR_CAPTION, intBut, intIcn)

        ' OK-only boxes give DialogResult.OK here.
        Return ret
    End Function
End Module
