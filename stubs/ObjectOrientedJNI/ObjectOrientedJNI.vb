' Stand-in for the ObjectOrientedJNI runtime: the members that src/ and host/ call, over the running VM's JNI function table.
Public Class JObject
    ' Handle 0 is null; any other is a place in this table of global references.
    Private Shared ReadOnly Refs As New List(Of IntPtr) From {IntPtr.Zero}
    Public ReadOnly Handle As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal o As JObject)
        Handle = o.Handle
    End Sub

    Public Sub New(ByVal handle As Integer)
        Me.Handle = handle
    End Sub

    Public Function NewNativeRef() As Integer
        Return ToHandle(ToRef(Handle))
    End Function

    Public Shared Function ToHandle(ByVal ref As IntPtr) As Integer
        If ref = IntPtr.Zero Then Return 0
        Refs.Add(JNIEnvHelper.Fn(Of JNIEnvHelper.RefFn)(21)(JNIEnvHelper.Env, ref))
        Return Refs.Count - 1
    End Function

    Public Shared Function ToRef(ByVal handle As Integer) As IntPtr
        Return Refs(handle)
    End Function
End Class

Public Class JClass
    Inherits JObject

    Public Sub New(ByVal handle As Integer)
        MyBase.New(handle)
    End Sub
End Class

Public Class JString
    Inherits JObject

    Public Sub New(ByVal o As JObject)
        MyBase.New(o)
    End Sub

    Public Sub New(ByVal s As String)
        MyBase.New(ToHandle(JNIEnvHelper.Fn(Of JNIEnvHelper.TextFn)(167)(JNIEnvHelper.Env, s)))
    End Sub

    Public Shared Narrowing Operator CType(ByVal s As JString) As String
        If s.Handle = 0 Then Throw New NullReferenceException("The Java string is null.")
        Dim ref = ToRef(s.Handle), chars = JNIEnvHelper.Fn(Of JNIEnvHelper.CharsFn)(169)(JNIEnvHelper.Env, ref, IntPtr.Zero)
        Dim text = Marshal.PtrToStringUTF8(chars)
        JNIEnvHelper.Fn(Of JNIEnvHelper.ReleaseFn)(170)(JNIEnvHelper.Env, ref, chars)
        Return text
    End Operator
End Class

Public Class JNIEnvHelper
    ' The JNIEnv of the native call in progress on this thread.
    <ThreadStatic> Public Shared Env As IntPtr

    Public Delegate Function RefFn(ByVal env As IntPtr, ByVal obj As IntPtr) As IntPtr
    Public Delegate Function TextFn(ByVal env As IntPtr, <MarshalAs(UnmanagedType.LPUTF8Str)> ByVal text As String) As IntPtr
    Public Delegate Function CharsFn(ByVal env As IntPtr, ByVal str As IntPtr, ByVal isCopy As IntPtr) As IntPtr
    Public Delegate Sub ReleaseFn(ByVal env As IntPtr, ByVal str As IntPtr, ByVal chars As IntPtr)
    Public Delegate Function ThrowFn(ByVal env As IntPtr, ByVal cls As IntPtr, <MarshalAs(UnmanagedType.LPUTF8Str)> ByVal message As String) As Integer

    ' The function at this index of JNINativeInterface_ in the JDK's include/jni.h.
    Public Shared Function Fn(Of T)(ByVal index As Integer) As T
        Return Marshal.GetDelegateForFunctionPointer(Of T)(Marshal.ReadIntPtr(Marshal.ReadIntPtr(Env), index * IntPtr.Size))
    End Function

    Public Shared Function FindClass(ByVal name As String) As JClass
        Return New JClass(JObject.ToHandle(Fn(Of TextFn)(6)(Env, name)))
    End Function

    Public Shared Sub ThrowNew(ByVal message As String)
        Fn(Of ThrowFn)(14)(Env, JObject.ToRef(FindClass("java/lang/RuntimeException").Handle), message)
    End Sub
End Class
