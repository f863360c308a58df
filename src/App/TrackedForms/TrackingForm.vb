' Declares a class with no members, visible only within its own assembly.
Namespace App.TrackedForms
Friend Class TrackingForm

End Class
End Namespace
