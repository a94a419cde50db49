Imports System.Configuration

' The designer's properties read and write Me(StringTable.aw(id)), while ApplicationSettingsBase
' registers each setting under the name of its property. This part registers every setting again
' under the key that its own property asks for.
Partial Friend NotInheritable Class AppSettings

    ''' <summary>
    ''' While the constructor reads a property: String.Empty, or the key that Item was asked for and
    ''' that no setting has. Nothing at all other times.
    ''' </summary>
    Private mNotedKey As String

    Public Sub New()
        For Each oSetting As SettingsProperty In Properties.Cast(Of SettingsProperty)().ToList()
            mNotedKey = String.Empty
            CallByName(Me, oSetting.Name, CallType.Get)
            If mNotedKey.Length > 0 Then
                Properties.Remove(oSetting.Name)
                oSetting.Name = mNotedKey
                Properties.Add(oSetting)
            End If
        Next
        mNotedKey = Nothing
    End Sub

    Default Public Overrides Property Item(propertyName As String) As Object
        Get
            If mNotedKey IsNot Nothing AndAlso Properties(propertyName) Is Nothing Then
                mNotedKey = propertyName
                Return Nothing
            End If
            Return MyBase.Item(propertyName)
        End Get
        Set(value As Object)
            MyBase.Item(propertyName) = value
        End Set
    End Property

End Class
