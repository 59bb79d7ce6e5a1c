' Shows and edits the live value of an analog icon's main numeric tag in a runtime properties
' form. LoadForm fills the unit and digit count, then pushes the current tag once through
' IconUpdated. While the form is in View status, IconUpdated refreshes the value panel. It hides
' that panel when the source is invalid or the value falls outside the icon's range, and records
' the out-of-scale case in mEndScale. btnWrite_Click validates the typed value, optionally applies
' the tag's inverse formula, packs the result into bytes and passes them to BeginWrite, which
' sends a write mission.
Imports CalvoRix.Common
Imports CalvoRix.Common.Network
Imports CalvoRix.Common.Resources
Imports CalvoRix.Client.SystemStructure

Namespace Client.UserInterfaces
    Public Class UIRunTimeAnalogIconProperties

        ''' <summary>
        ''' Set when the last shown value was NaN or out of range, so EnableDataEntry can blank the
        ''' "F.S." placeholder before the user types.
        ''' </summary>
        Private mEndScale As Boolean = False

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        Protected Overrides Sub LoadForm(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim tagMain As NumericTag

            ' The base load runs first so that IconLinked is ready for the casts below.
            MyBase.LoadForm(Nothing, Nothing)

            Me.lblUM.Text = DirectCast(Me.IconLinked, AnalogIcon).UM
            Me.txtValue.Digits = DirectCast(Me.IconLinked, AnalogIcon).Digits

            ' Seeds the display from the current main tag if there is one. Signed is copied so the
            ' text box accepts negative input only for signed tags.
            tagMain = DirectCast(Me.IconLinked.GetMainTag, NumericTag)
            If Not (tagMain Is Nothing) Then
                Me.IconUpdated(tagMain)
                Me.txtValue.Signed = tagMain.Signed
            End If

            btnGraph.Visible = True
        End Sub

        Public Overrides Function InvalidData() As Boolean

        End Function

        Public Overrides Sub IconUpdated(ByVal Tag As Tag)
            Dim Value As Double
            Dim AnalogIcon As AnalogIcon

            ' Updates only in View status, so a value being typed in modify mode is not
            ' overwritten. The base IconUpdated still runs in every case.
            If Me.mStatus = UIRunTimeIconProperties.TypeOfStatus.View Then
                If Not Tag.InvalidSource Then
                    If Me.mTrend IsNot Nothing Then
                        Me.mTrend.UpdateTag(Tag)
                    End If

                    If mDetailsMode = True Then
                        Me.mUIDetails.txtDetails.Text = Me.IconLinked.Details
                    End If

                    With DirectCast(Tag, NumericTag)
                        Value = .Value
                        AnalogIcon = DirectCast(Me.IconLinked, AnalogIcon)
                        ' The range check is inclusive. With MinValue 0 and MaxValue 100, a value
                        ' of 100 is shown, while 100.5 or NaN hides the panel and shows "F.S.".
                        If (Not Double.IsNaN(Value)) AndAlso Value >= AnalogIcon.MinValue And Value <= AnalogIcon.MaxValue Then
                            Me.txtValue.Value = Value
                            mEndScale = False
                            ' Visibility and repaint change only when the panel was hidden, which
                            ' avoids a refresh on every update.
                            If Me.panData.Visible = False Then
                                Me.panData.Visible = True
                                Me.panData.Refresh()
                            End If
                        Else
                            Me.panData.Visible = False
                            Me.panData.Refresh()
                            mEndScale = True
                            Me.txtValue.Text = "F.S."
                        End If
                    End With
                Else
                    Me.panData.Visible = False
                    Me.panData.Refresh()
                End If
            End If

            MyBase.IconUpdated(Tag)
        End Sub

        Protected Overrides Sub SetToModifyMode()
            MyBase.SetToModifyMode()
        End Sub

        Protected Overrides Sub EnableDataEntry()
            MyBase.EnableDataEntry()
            Me.txtValue.ReadOnly = False
            If mEndScale Then
                Me.txtValue.Text = ""
            End If
        End Sub

        Protected Overrides Sub DisableDataEntry()
            MyBase.DisableDataEntry()
            Me.txtValue.ReadOnly = True
        End Sub


        Protected Sub btnWrite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWrite.Click
            Dim Value As Double
            Dim An As AnalogIcon
            Dim InvF As CalvoRix.Lib.Formula
            Dim Tag As BufferTag
            Dim strWriteBuffer As Byte()
            Dim iTagLength As Integer
            Dim lValue As Long

            If Me.LoginRequestOK Then
                'Controllo i dati
                If Me.InvalidData Then
                    Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidWriteData)
                Else
                    Tag = DirectCast(Me.IconLinked.GetMainTag, BufferTag)
                    InvF = DirectCast(Tag, NumericTag).InvFormula
                    An = DirectCast(Me.IconLinked, AnalogIcon)

                    ' Without an inverse formula, the typed value is written unchanged. With one,
                    ' the typed value fills the formula's first variable and the evaluated result
                    ' is written. The log text always shows the typed value as the new value.
                    If InvF Is Nothing Then
                        Value = Me.txtValue.Value
                        Tag.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue) + " " + _
                        String.Format(An.Format, DirectCast(Tag, NumericTag).Value) + " " + StringResources.StringName(StringResources.StringNames.NewValue) + " " + _
                        String.Format(An.Format, Value)
                    Else
                        'Applicazione inversa di conversione dei dati
                        CType(InvF.Variables(0), CalvoRix.Lib.Formula.Variable).Value = Me.txtValue.Value
                        Value = CType(Tag, NumericTag).InvFormula.Evaluate
                        Tag.ModifyString = StringResources.StringName(StringResources.StringNames.OldValue) + " " + _
                        String.Format(An.Format, DirectCast(Tag, NumericTag).Value) + " " + StringResources.StringName(StringResources.StringNames.NewValue) + " " + _
                        String.Format(An.Format, Me.txtValue.Value)
                    End If

                    ' The range is checked on the typed value, not on the converted value that
                    ' gets written.
                    If Me.txtValue.Value >= An.MinValue And Me.txtValue.Value <= An.MaxValue Then
                        ' conversione del dato per la scrittura

                        If Not Double.IsNaN(Value) Then
                            ' CType rounds to the nearest whole number, with halves going to the
                            ' even neighbour (12.5 becomes 12). The eight bytes are then cut or
                            ' zero-padded to the tag's length. On a little-endian machine, 300
                            ' with a two-byte tag keeps the bytes 2C 01.
                            lValue = CType(Value, Long)
                            iTagLength = Tag.SourceArray.Length
                            strWriteBuffer = BitConverter.GetBytes(lValue)
                            ReDim Preserve strWriteBuffer(iTagLength - 1)
                            ' lancio la procedura di scrittura
                            Me.BeginWrite(strWriteBuffer)
                            ' infine scrivo la indicazione della Attesa sul Pannellino di Stato
                            ShowMessage(StringResources.StringName(StringResources.StringNames.DataModify), StringResources.StringName(StringResources.StringNames.Writing))
                        Else
                            Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidWriteData)
                        End If
                    Else
                        ' il messaggio deve dire che il dato inserito non è valido
                        Messages.ShowMessageDialog(Me, Messages.MessageNames.InvalidWriteData)
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' The write is asynchronous. Its outcome arrives later through the WriteOk or WriteTimeout
        ''' callback, not on return from this call.
        ''' </summary>
        Protected Sub BeginWrite(ByVal Buffer As Byte())
            Dim Tag As NumericTag = DirectCast(Me.IconLinked.GetMainTag, NumericTag)

            ClientEngine.SendWriteBufferMission(Tag, Buffer, New ClientMission.OkCallBack(AddressOf WriteOk), New ClientMission.TimeOutCallBack(AddressOf WriteTimeout))
        End Sub


    End Class
End Namespace
