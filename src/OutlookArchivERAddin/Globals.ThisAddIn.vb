''' <summary>
''' Keeps one shared ThisApplication reference that can be set only once; after a non-Nothing value
''' is stored, any further assignment throws.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Globals
    
    Private Shared _ThisApplication As OutlookArchivERAddin.ThisApplication
    
    Friend Shared Property ThisApplication() As OutlookArchivERAddin.ThisApplication
        Get
            Return _ThisApplication
        End Get
        Set(ByVal value As OutlookArchivERAddin.ThisApplication)
            ' Setting Nothing while the field is unset leaves it open for a later value, but
            ' assigning the same object again still throws.
            If (_ThisApplication Is Nothing) Then
                _ThisApplication = value
            Else
                Throw New System.NotSupportedException
            End If
        End Set
    End Property
    
End Class
