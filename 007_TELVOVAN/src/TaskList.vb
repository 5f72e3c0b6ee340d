' Declares an empty friend class named TaskList.
Imports SyteTra
Friend Class TaskList
End Class
