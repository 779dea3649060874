' Holds an empty Worksheet class that declares no members.
Namespace Excel
Class Worksheet

End Class
End Namespace
