Imports CalvoRix.Lib.UserControls
Imports CalvoRix.Lib
Imports DB = CalvoRix.Lib.Database
Imports T = CalvoRix.Lib.CalvoRixTranslator.ClientTranslator
Imports U = CalvoRix.Lib.GLB_Utility
Imports A = System.Windows.Forms.Keys
Imports Sg = CalvoRix.Lib.Settings

Namespace Client.UserInterfaces
Partial Public Class UITagProperties
    Inherits System.Windows.Forms.Form

    Sub New()
        ' VB bounds are upper indices, so each Track array holds six slots, 0 to 5. All eight use
        ' the same bound, so an index valid in one is valid in all. They are created before
        ' InitializeComponent so they already exist if an event fires while the controls are being
        ' set up.
        TrackName = New String(5) {}
        TrackRemark = New String(5) {}
        TrackFormula = New String(5) {}
        TrackFormat = New String(5) {}
        ' New string arrays start with Nothing in every slot, not empty strings, until something
        ' assigns them.
        TrackType = New String(5) {}
        TrackEU = New String(5) {}
        ' Numeric and Boolean arrays start filled with 0 and False, so an unset slot cannot be
        ' told apart from a stored zero or False.
        TrackPointer = New Long(5) {}
        TrackIsPointer = New Boolean(5) {}

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    'Override del metodo Dispose per ripulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed objects are released only when disposing is True. On the finalizer path they may
        ' already have been collected, so they are left alone.
        If disposing Then
            ' components can be Nothing, so it is checked before Dispose is called on it.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' This runs whether disposing is True or False, so the base form always gets to release
        ' its own resources.
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Unlike the other controls, this one is Private, so code outside this class cannot reach it.
    ''' </summary>
    Private WithEvents cmbPIDAMWriteBit As System.Windows.Forms.ComboBox
End Class
End Namespace
