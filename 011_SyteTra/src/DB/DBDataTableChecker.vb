' Holds only a public table name field and has no behavior.
Namespace DB
	Public Class DBDataTableChecker
		Public TableName As String

	End Class

End Namespace
