''' <summary>
''' Temporarily represent a font dictionnary.
''' </summary>
Public Class FontDictionary
	Inherits System.Collections.DictionaryBase
	
    ''' <summary>
    ''' Reads go through the base class's IDictionary view, so a missing key yields Nothing rather
    ''' than throwing; Engine.getUnicode checks Contains first.
    ''' </summary>
    Default Public Property Item(key As Integer) As UnicodeWithType
        Get
            Return CType(Dictionary.Item(key), UnicodeWithType)
        End Get
        Set(value As UnicodeWithType)
            Dictionary.Item(key) = value
        End Set
    End Property
    
 
    ReadOnly Public Property Keys() As ICollection
        Get
            Return Dictionary.Keys
        End Get
    End Property
 
    ReadOnly Public Property Values() As ICollection
        Get
            Return Dictionary.Values
        End Get
    End Property
    
    ''' <summary>
    ''' A duplicate key throws from the underlying Hashtable; in Engine's loader that ends the load.
    ''' </summary>
    Public Sub Add(key As Integer, value As UnicodeWithType)
        Dictionary.Add(key, value)
    End Sub
	
    Public Function Contains(key As Integer) As Boolean
        Return Dictionary.Contains(key)
    End Function
 
    Public Sub Remove(key As Integer)
        Dictionary.Remove(key)
    End Sub
    
    ' checking key must be of type integer 
    ' and not less than 0020(hex)
    Protected Overrides Sub OnInsert(key As [Object], value As [Object])
        ' The GetType comparison is exact, so only boxed Integer keys pass; a Long key with the
        ' same value is rejected, and so is a subclass of UnicodeWithType as the value.
        If [key].GetType() IsNot Type.GetType("System.Int32") Then
            Throw New ArgumentException("Key must be of type integer.", "key")
        End If
        Dim i As Integer=ctype (Key,Integer)
        ' Keys below hex 20 are refused, which keeps control codes out of the table.
        If  i< &H20 Then
            Throw New ArgumentException("Key must be more than 0020(HEX).", "Lowest Boundery: key")
        End If
        If value.GetType() IsNot  Type.GetType("ConversionAssembly.UnicodeWithType") Then
            Throw New ArgumentException("Value must be of type UnicodeWithType.", "Value")
        End If
    End Sub 'OnInsert
 
    ' checking key must be of type integer
    ' and not less than 0020 (hex)
    Protected Overrides Sub OnRemove(key As [Object], value As [Object])
        ' Removal applies the same key checks as insertion, so a key below hex 20 cannot be
        ' removed even by name.
        If [key].GetType() IsNot Type.GetType("System.Int32") Then
            Throw New ArgumentException("Key must be of type integer.", "key")
        End If
        Dim i As Integer=ctype (Key,Integer)
        If  i< &H20 Then
            Throw New ArgumentException("Key must be more than 0020(HEX).", "Lowest Boundery: key")
        End If
    End Sub 'OnRemove
 
 

    ' checking key must be of type integer
    ' and not less than 0020 (hex)
    Protected Overrides Sub OnSet(key As [Object], oldValue As [Object], newValue As [Object])
        ' Runs when an existing key is assigned through Item, and repeats the insertion checks
        ' against the new value.
        If key.GetType() IsNot Type.GetType("System.Int32") Then
            Throw New ArgumentException("Key must be of type integer.", "key")
        End If
      Dim i As Integer=ctype (Key,Integer)
        If  i< &H20 Then
            Throw New ArgumentException("Key must be more than 0020(HEX).", "key")
        End If
        If newValue.GetType() IsNot  Type.GetType("ConversionAssembly.UnicodeWithType") Then
            Throw New ArgumentException("newValue must be of type UnicodeWithType.", "newValue")
        End If
    End Sub 'OnSet
 
 
    ' this method is called 
    ' whenever the program need to check the key, value, 
    ' thus the use of polymorhism
   Protected Overrides Sub OnValidate(key As [Object], value As [Object])
         ' DictionaryBase calls OnValidate before OnInsert, OnSet and OnRemove, so every key and
         ' value is checked twice on those paths. The messages differ but the conditions are the
         ' same.
         If key.GetType() IsNot Type.GetType("System.Int32") Then
            Throw New ArgumentException("key must be of type integer.", "key")
        End If
        Dim i As Integer= CType (key,Integer)
        If  i< &H20 Then
            Throw New ArgumentException("Key must be no more than 0020(HEX).", "key")
        End If
        If value.GetType() IsNot  Type.GetType("ConversionAssembly.UnicodeWithType") Then
            Throw New ArgumentException("newValue must be of type UnicodeWithType.", "newValue")
        End If
    End Sub 'OnValidate
 
End Class
