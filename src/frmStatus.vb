' Shows 46 check boxes, one per entry of gvaInfoRequestValues, each ticked when
' gvaOpenInfoRequests.FindRequest finds that entry's iValue. The Edit button toggles the form: the
' first click enables the boxes, the next click sends a numeric info request through ToRIO for
' each ticked box, then disables the boxes and re-syncs them. gvtInfoRequestForm is True while the
' form is loaded and False after it closes.
Imports System.Windows.Forms

Public Class FrmStatus
    ''' <summary>
    ''' Box i here always pairs with gvaInfoRequestValues(i), so every loop below uses one index for
    ''' both arrays.
    ''' </summary>
    Dim chkRequest As Variables.uInfoRequestData
    Dim cmdEdit As New Button
    Private Sub FrmStatus_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        gvtInfoRequestForm = False

    Me.Dispose()
    End Sub

    Private Sub FrmStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error GoTo DisplayError

        Dim iCheck As Int16
        Dim iCount As Int16
        Dim iNewLeft As Int16
        Dim iNewTop As Int16

        iNewLeft = 12
        iNewTop = 12
        ' Bounds 0 to 46 give 47 slots, but only 0 to 45 are filled.
        ReDim chkRequest.chkRequest(46)

            For iCount = 0 To 45
            Dim newCheck As New CheckBox
            Me.Controls.Add(newCheck)

            newCheck.Visible = True
            newCheck.Top = iNewTop
            newCheck.Left = iNewLeft
            newCheck.Text = gvaInfoRequestValues(iCount).sLabel
            newCheck.Width = 200
            newCheck.Enabled = False
            ' iCheck starts at 0 and rises with iCount, so it matches iCount here.
            chkRequest.chkRequest(iCheck) = newCheck
            iCheck += 1
            iNewTop += 25
            ' After every 12th box a new column starts 225 pixels to the right. For example, box
            ' 12 lands at left 237, top 12. The 46 boxes fill columns of 12, 12, 12 and 10, so
            ' iNewLeft ends at 687.
            If iCheck Mod 12 = 0 Then
                iNewTop = 12
                iNewLeft = iNewLeft + 225
            End If
        Next

        ' With iNewLeft at 687 the width is 887, so Cancel sits at left 637.
        Me.Width = iNewLeft + 200
        Me.Height = 414

        Me.Controls.Add(cmdEdit)
        cmdEdit.Top = Me.Height - 85
        cmdEdit.Text = "&Edit"
        cmdEdit.Left = 150
        cmdEdit.Height = 33
        cmdEdit.Width = 75
        cmdEdit.Visible = True
        AddHandler cmdEdit.Click, AddressOf cmdEdit_Click

        Dim cmdCancel As New Button

        Me.Controls.Add(cmdCancel)
        cmdCancel.Top = Me.Height - 85
        cmdCancel.Text = "&Cancel"
        cmdCancel.Left = Me.Width - 250
        cmdCancel.Height = 33
        cmdCancel.Width = 75
        cmdCancel.Visible = True
        AddHandler cmdCancel.Click, AddressOf cmdCancel_Click

        gvtInfoRequestForm = True
        gviInfoRequestCount = gvaOpenInfoRequests.bCount

        For iCount = 0 To 45
            If gvaOpenInfoRequests.FindRequest(gvaInfoRequestValues(iCount).iValue) Then
                chkRequest.chkRequest(iCount).CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkRequest.chkRequest(iCount).CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
        Next

        Exit Sub

DisplayError:

        DiskWork.ErrorMessage("Error Loading Status Form", "Status Error")
        Exit Sub

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        On Error GoTo DisplayError

        Dim iCount As Int16

        ' The caption also holds the mode, so changing either caption string breaks the toggle.
        If cmdEdit.Text = "&Edit" Then
            For iCount = 0 To 45

                chkRequest.chkRequest(iCount).Enabled = True
            Next

            cmdEdit.Text = "&Send"
        Else
            ' The open list is emptied before sending, so the refresh afterwards shows only what
            ' it holds once the sends return.
            gvaOpenInfoRequests.ClearRequest()

            For iCount = 0 To 45
                If chkRequest.chkRequest(iCount).CheckState = System.Windows.Forms.CheckState.Checked Then
                    ToRIO.SendRIONumericInfoRequest(gvaInfoRequestValues(iCount).iValue, 0, gcNOTDEFINED)
                End If
                chkRequest.chkRequest(iCount).Enabled = False
            Next

            UpdateRequestStatus()
            cmdEdit.Text = "&Edit"
        End If

        Exit Sub

DisplayError:

        DiskWork.ErrorMessage("Error Determining Info Request", "Display Error")

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub
    ''' <summary>
    ''' Re-ticks each box from gvaOpenInfoRequests, then sets tChange to False once the form matches
    ''' the list. It always returns True.
    ''' </summary>
    Public Function UpdateRequestStatus()
        Dim iCount As Int16

        UpdateRequestStatus = True

        For iCount = 0 To 45
            If gvaOpenInfoRequests.FindRequest(gvaInfoRequestValues(iCount).iValue) Then
                chkRequest.chkRequest(iCount).CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkRequest.chkRequest(iCount).CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
        Next
        gvaOpenInfoRequests.tChange = False

        UpdateRequestStatus = True
    End Function
End Class
