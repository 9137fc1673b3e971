' Lists each connected entry of the shared gvaIPClients table as a row with its address, type and
' a checkbox, then disconnects either the checked entries or all clients. Load builds the rows and
' numbers them with iCount. The Selected handler finds the checkboxes again by those names and
' that count, so it depends on Load having run first. Each checkbox's Tag holds its gvaIPClients
' index, and the entry's type picks Clients, LegacyClients or USIClients.
Imports FenleTra.Variables
Public Class FrmListClients
    ''' <summary>
    ''' Number of rows built in Load; kept on the form so the disconnect loop walks exactly those
    ''' rows.
    ''' </summary>
    Dim iCount As Int16
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub FrmListClients_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Restores the main form's topmost state from gvtStayOnTop before this form is disposed.
        FrmMain.AlwaysOnTop(FrmMain, gvtStayOnTop)
        Me.Dispose()
    End Sub
    Private Sub FrmListClients_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iIP As Int16
        Dim iClient As Int16
        Dim sName As String
        Dim cbxName As String
        Dim lblName As String
        Dim cbx As CheckBox
        Dim lbl As Label
        Dim lblType As Label
        On Error GoTo ErrHandler
        ' Only connected entries get a row, and rows are numbered by iCount rather than iIP so
        ' names stay contiguous. Example: if entries 0 and 2 are connected, chkClient0 gets Tag 0
        ' and chkClient1 gets Tag 2.
        For iIP = 0 To gviIPCount - 1
            If gvaIPClients(iIP).tConnected Then
                lblName = "lblIP" & iCount
                iClient = gvaIPClients(iIP).iIndex
                lbl = New Label
                Me.grpList.Controls.Add(lbl)
                lbl.Name = lblName
                lbl.Left = 7
                ' Rows sit 25 pixels apart from a base of 40, so row 2 is placed at 90.
                lbl.Top = (iCount * 25) + 40
                cbxName = "chkClient" & iCount
                cbx = New CheckBox
                Me.grpList.Controls.Add(cbx)
                cbx.Name = cbxName
                cbx.Tag = iIP
                cbx.Left = 143
                ' Raised 4 pixels so the checkbox lines up with the label text.
                cbx.Top = lbl.Top - 4
                cbx.Width = 20
                cbx.TextAlign = ContentAlignment.MiddleLeft
                cbx.Text = ""
                'Label for client type
                lblType = New Label
                lblName = "lblType" & iCount
                Me.grpList.Controls.Add(lblType)
                lblType.Name = lblName
                lblType.Left = 160
                lblType.Top = lbl.Top
                ' Any type that is neither gcCLIENT nor gcLEGACY is read from USIClients and
                ' labelled with a fixed type.
                If gvaIPClients(iIP).iType = gcCLIENT Then
                    lbl.Text = Clients(iClient).sIPAddress
                    lblType.Text = Clients(iClient).sTypeLabel
                Else
                    If gvaIPClients(iIP).iType = gcLEGACY Then
                        lbl.Text = LegacyClients(iClient).sIPAddress
                        lblType.Text = LegacyClients(iClient).sTypeLabel
                    Else
                        lbl.Text = USIClients(iClient).sIPAddress
                        lblType.Text = "USI"
                    End If
                End If
                iCount += 1
            End If
        Next iIP
        ' Example with 3 rows: group height 130, form height 250, Cancel at 170, disconnect group
        ' at 150.
        Me.grpList.Height = iCount * 30 + 40
        Me.Height = Me.grpList.Height + 120
        Me.btnCancel.Top = Me.Height - 80
        Me.grpDisconnect.Top = Me.Height - 100

        Exit Sub
' An error stops the row loop; rows already added stay on the form and sizing is skipped.
ErrHandler:
        sName = "Error loading clients"
        ErrorMessage(sName, "Form Load Error")
        Exit Sub
    End Sub

    Private Sub BtnSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelected.Click
        Dim iIP As Int16
        Dim iClient As Int16
        Dim iCtr As Int16
        Dim sName As String
        Dim cbxName As String
        On Error GoTo ErrHandler
        ' Rebuilds the names used in Load, and each checked box's Tag gives back its gvaIPClients
        ' index.
        For iCtr = 0 To iCount - 1
            cbxName = "chkClient" & iCtr
            If CType(Me.grpList.Controls(cbxName), CheckBox).Checked Then
                iIP = Me.grpList.Controls(cbxName).Tag
                iClient = gvaIPClients(iIP).iIndex
                'Find associated client index and disconnect
                If gvaIPClients(iIP).iType = gcCLIENT Then
                    ' The socket is dropped by handle first, then the event is logged, the record
                    ' is reset and the entry is marked not connected so later lists skip it.
                    SocketForm.listenSocket.Disconnect(Clients(iClient).iHandle)
                    DisplayActivity("Client disconnected from server - User", Clients(iClient).sIPAddress, True)
                    Clients(iClient).Disconnect()
                    gvaIPClients(iIP).tConnected = False
                Else
                    If gvaIPClients(iIP).iType = gcLEGACY Then
                        SocketForm.LegacyListenSocket.Disconnect(LegacyClients(iClient).iHandle)
                        DisplayActivity("Legacy Client disconnected from server - User", LegacyClients(iClient).sIPAddress, True)
                        LegacyClients(iClient).Disconnect()
                        gvaIPClients(iIP).tConnected = False
                    Else
                        SocketForm.USISocket.Disconnect(USIClients(iClient).iHandle)
                        DisplayActivity("USI Client disconnected from server - User", USIClients(iClient).sIPAddress, True)
                        USIClients(iClient).Disconnect()
                        gvaIPClients(iIP).tConnected = False
                    End If
                End If
            End If
        Next iCtr
        ' Reached only when every checked disconnect succeeded; an error leaves the form open.
        Me.Close()
        Exit Sub

ErrHandler:
        sName = "Error disconnecting clients"
        ErrorMessage(sName, "Client List Error")
        Exit Sub
    End Sub

    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
        On Error GoTo ErrHandler
        ' gcALL asks for client sockets of every kind to be closed.
        CloseAllClientSockets(gcALL)
        Me.Close()
        Exit Sub

ErrHandler:
        ErrorMessage("Error disconnecting all clients", "Client List Error")
        Exit Sub
    End Sub
End Class
