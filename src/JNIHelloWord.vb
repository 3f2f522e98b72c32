Imports ObjectOrientedJNI
Public Class JNIHelloWord
Inherits JObject
    ''' <summary>
    ''' This is looked up by the bare name "JNIHelloWord", so it must match the Java class name in
    ''' the default package.
    ''' </summary>
    Public Shared clazz As JClass = JNIEnvHelper.FindClass("JNIHelloWord")

    ' Default Constructor
    Public Sub New()
    End Sub

    ' Copy Constructor
    Public Sub New(ByVal o As JObject)
        MyBase.New(o)
        ' Code necessary so that the underlying C++ object is properly initialized should not be changed
    End Sub

End Class ' End of JNIHelloWord

''' <summary>
''' There is one MustOverride per Java instance native overload, so adding a native method in Java
''' needs a matching member here and in the implementing class.
''' </summary>
Public MustInherit Class JNIHelloWordJNIProxy
Inherits JNIHelloWord

    Public Sub New(ByVal o As JObject)
	MyBase.New(o)
    End Sub

    ' Method Called from Java
    Public MustOverride Overloads Sub PrintMessage()
    ' Method Called from Java
    Public MustOverride Overloads Function PrintMessage(ByVal p0 As Integer) As Integer
    ' Method Called from Java
    Public MustOverride Overloads Function PrintMessage(ByVal p0 As JObject, ByVal p1 As Integer) As JObject
    ' Method Called from Java
    Public MustOverride Overloads Function PrintMessage(ByVal p0 As JObject, ByVal p1 As Long) As JObject

End Class

Public Class JNIHelloWordJNINImpl
Inherits JNIHelloWordJNIProxy

    Public Sub New(ByVal o As JObject)
	MyBase.New(o)
    End Sub

    ' Method Called from Java
    Public Overrides Sub PrintMessage()
Console.WriteLine("VB-PrintMessage")
    End Sub

    ' Method Called from Java
    Public Overrides Function PrintMessage(ByVal p0 As Integer) As Integer
Return p0
    End Function

    ' Method Called from Java
    Public Overrides Function PrintMessage(ByVal p0 As JObject, ByVal p1 As Integer) As JObject
Return New JString(p0)
    End Function

    ' Method Called from Java
    Public Overrides Function PrintMessage(ByVal p0 As JObject, ByVal p1 As Long) As JObject
Return New JString(p0)
    End Function

    ' Method Called from Java
    Public Shared Function PrintMessageStatic() As JObject
Return New JString("VB-PrintMessageStatic")
    End Function

    ' Method Called from Java
    Public Shared Sub PrintMessageStatic(ByVal p0 As Integer)
Console.WriteLine("VB-PrintMessageStatic(int)")
    End Sub

    ' Method Called from Java
    Public Shared Function PrintMessageStatic(ByVal p0 As JString) As Integer
Console.WriteLine(CType(p0, String))
return 110
    End Function

End Class


Public Class JNIHelloWordJNINatives

    ''' <summary>
    ''' The name follows JNI mangling and must not change: the Java prefix, then class and method,
    ''' then "__" and the argument signature ("I" for int, "J" for long, "Ljava_lang_Object_2" for
    ''' Object, with "_2" standing for ";").
    ''' </summary>
    Public Shared Sub Java_JNIHelloWord_PrintMessage__(ByVal env As Integer, ByVal obj As Integer) 
	Try
	    Dim tmp As JNIHelloWordJNINImpl = New JNIHelloWordJNINImpl(New JObject(obj))
	    tmp.PrintMessage()
	    ' We cannot delete the tmp object, because it represents the Native Code itself !
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	End Try
    End Sub
    Public Shared Function Java_JNIHelloWord_PrintMessage__I(ByVal env As Integer, ByVal obj As Integer, ByVal p0 As Integer) As Integer
	Try
	    Dim tmp As JNIHelloWordJNINImpl = New JNIHelloWordJNINImpl(New JObject(obj))
	    Return tmp.PrintMessage(p0)
	    ' We cannot delete the tmp object, because it represents the Native Code itself !
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	    ' Nothing here becomes 0 for an Integer, and Java is handed the exception raised just
	    ' above instead.
	    Return Nothing
	End Try
    End Function
    Public Shared Function Java_JNIHelloWord_PrintMessage__Ljava_lang_Object_2I(ByVal env As Integer, ByVal obj As Integer, ByVal p0 As Integer, ByVal p1 As Integer) As Integer
	Try
	    Dim tmp As JNIHelloWordJNINImpl = New JNIHelloWordJNINImpl(New JObject(obj))
	    ' Java gets back a fresh native reference as an Integer handle; if PrintMessage returns
	    ' Nothing, this line throws and the Catch turns it into a Java exception.
	    Return tmp.PrintMessage(New JObject(p0), p1).NewNativeRef()
	    ' We cannot delete the tmp object, because it represents the Native Code itself !
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	    Return Nothing
	End Try
    End Function
    Public Shared Function Java_JNIHelloWord_PrintMessage__Ljava_lang_Object_2J(ByVal env As Integer, ByVal obj As Integer, ByVal p0 As Integer, ByVal p1 As Long) As Integer
	Try
	    Dim tmp As JNIHelloWordJNINImpl = New JNIHelloWordJNINImpl(New JObject(obj))
	    Return tmp.PrintMessage(New JObject(p0), p1).NewNativeRef()
	    ' We cannot delete the tmp object, because it represents the Native Code itself !
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	    Return Nothing
	End Try
    End Function
    ''' <summary>
    ''' Static natives receive the class handle instead of an object handle.
    ''' </summary>
    Public Shared Function Java_JNIHelloWord_PrintMessageStatic__(ByVal env As Integer, ByVal clazz As Integer) As Integer
	Try
	    Return JNIHelloWordJNINImpl.PrintMessageStatic().NewNativeRef()
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	    Return Nothing
	End Try
    End Function
    Public Shared Sub Java_JNIHelloWord_PrintMessageStatic__I(ByVal env As Integer, ByVal clazz As Integer, ByVal p0 As Integer) 
	Try
	    JNIHelloWordJNINImpl.PrintMessageStatic(p0)
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	End Try
    End Sub
    Public Shared Function Java_JNIHelloWord_PrintMessageStatic__Ljava_lang_String_2(ByVal env As Integer, ByVal clazz As Integer, ByVal p0 As Integer) As Integer
	Try
	    ' The raw Java String handle is wrapped twice so that PrintMessageStatic can convert it to
	    ' a .NET String.
	    Return JNIHelloWordJNINImpl.PrintMessageStatic(New JString(New JObject(p0)))
	Catch ex As Exception
	    JNIEnvHelper.ThrowNew("Exception in Native Code")
	    Return Nothing
	End Try
    End Function


End Class ' End of JNIHelloWord Native Method Implementation
