' Event data that pairs a pressed key with a HotkeyModifierDefinition; both are fixed in the
' constructor and exposed read-only.
Imports System.Windows.Forms

Public Class HotkeyEventArgs
    Inherits System.EventArgs

    Private mKey As Keys

    Private mModifier As HotkeyModifierDefinition
    Public ReadOnly Property Key() As Keys
        Get
            Return mKey
        End Get
    End Property

    Public ReadOnly Property Modifier() As HotkeyModifierDefinition
        Get
            Return mModifier
        End Get
    End Property
    Public Sub New(ByVal Key As Keys, ByVal Modifier As HotkeyModifierDefinition)
        ' Masking with Keys.KeyCode drops the modifier bits, so Keys.D1 Or Keys.Control is stored
        ' as Keys.D1.
        mKey = Key And Keys.KeyCode
        mModifier = Modifier
    End Sub
End Class
