' Declares an empty class with no members, accessible only within its assembly.
Namespace Velnero
	Friend Class ResourceDummy
	End Class
End Namespace
