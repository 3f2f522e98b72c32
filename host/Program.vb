' The start, standing in for the java launcher and the runtime's native bridge: runs JNIHelloWord.main in a Java VM.
Module Program
    ''' <summary>
    ''' Mirrors JNI_CreateJavaVM(JavaVM**, void**, void*): the Long array is marshalled as a pointer
    ''' to its first element, so its three 8-byte slots are laid out as the JavaVMInitArgs
    ''' structure.
    ''' </summary>
    Delegate Function CreateFn(ByRef vm As IntPtr, ByRef env As IntPtr, ByVal args As Long()) As Integer
    Delegate Function RegisterFn(ByVal env As IntPtr, ByVal cls As IntPtr, ByVal methods As NativeMethod(), ByVal count As Integer) As Integer
    Delegate Function ArrayFn(ByVal env As IntPtr, ByVal length As Integer, ByVal cls As IntPtr, ByVal init As IntPtr) As IntPtr
    Delegate Sub SetFn(ByVal env As IntPtr, ByVal array As IntPtr, ByVal index As Integer, ByVal value As IntPtr)
    Delegate Function MethodFn(ByVal env As IntPtr, ByVal cls As IntPtr, <MarshalAs(UnmanagedType.LPUTF8Str)> ByVal name As String, <MarshalAs(UnmanagedType.LPUTF8Str)> ByVal signature As String) As IntPtr
    ''' <summary>
    ''' Passing args ByRef hands the VM the address of one pointer-sized value, which serves as a
    ''' single jvalue holding the String array reference.
    ''' </summary>
    Delegate Sub CallFn(ByVal env As IntPtr, ByVal cls As IntPtr, ByVal method As IntPtr, ByRef args As IntPtr)
    Delegate Function CheckFn(ByVal env As IntPtr) As Byte
    Delegate Sub DescribeFn(ByVal env As IntPtr)

    ' The JNI shapes of the seven natives.
    Delegate Sub VoidNative(ByVal env As IntPtr, ByVal self As IntPtr)
    Delegate Function IntNative(ByVal env As IntPtr, ByVal self As IntPtr, ByVal p0 As Integer) As Integer
    Delegate Function ObjectIntNative(ByVal env As IntPtr, ByVal self As IntPtr, ByVal p0 As IntPtr, ByVal p1 As Integer) As IntPtr
    Delegate Function ObjectLongNative(ByVal env As IntPtr, ByVal self As IntPtr, ByVal p0 As IntPtr, ByVal p1 As Long) As IntPtr
    Delegate Function ObjectNative(ByVal env As IntPtr, ByVal cls As IntPtr) As IntPtr
    Delegate Sub IntVoidNative(ByVal env As IntPtr, ByVal cls As IntPtr, ByVal p0 As Integer)
    Delegate Function StringIntNative(ByVal env As IntPtr, ByVal cls As IntPtr, ByVal p0 As IntPtr) As Integer

    ''' <summary>
    ''' Same layout as JNINativeMethod: the name and signature are marshalled as UTF-8 char
    ''' pointers, and Fn is the entry point.
    ''' </summary>
    Structure NativeMethod
        <MarshalAs(UnmanagedType.LPUTF8Str)> Public Name, Signature As String
        Public Fn As IntPtr
    End Structure

    ' Kept alive while the Java VM may call them.
    ReadOnly Bound As New List(Of [Delegate])

    ''' <summary>
    ''' Bound holds every delegate, because the function pointer alone does not stop the garbage
    ''' collector from reclaiming the delegate behind it.
    ''' </summary>
    Function Bind(ByVal name As String, ByVal signature As String, ByVal fn As [Delegate]) As NativeMethod
        Bound.Add(fn)
        Return New NativeMethod With {.Name = name, .Signature = signature, .Fn = Marshal.GetFunctionPointerForDelegate(fn)}
    End Function

    ' Stores the env of the native call in progress and turns a reference into a handle.
    Function HandleOf(ByVal env As IntPtr, ByVal ref As IntPtr) As Integer
        ' ToHandle creates its global reference through JNIEnvHelper.Env, so Env must be set
        ' first. Each call adds a new table entry, even for a reference seen before.
        JNIEnvHelper.Env = env
        Return ToHandle(ref)
    End Function

    Function Main(ByVal args As String()) As Integer
        ' 16 bytes is one JavaVMOption (optionString, extraInfo), assuming 8-byte pointers.
        Dim opt = Marshal.AllocHGlobal(16), vm, env As IntPtr
        Marshal.WriteIntPtr(opt, Marshal.StringToCoTaskMemUTF8("-Djava.class.path=" & AppContext.BaseDirectory))
        Marshal.WriteIntPtr(opt, 8, IntPtr.Zero)
        ' JavaVMInitArgs: JNI_VERSION_1_8 with one option, the options, unrecognized ones not ignored.
        Marshal.GetDelegateForFunctionPointer(Of CreateFn)(NativeLibrary.GetExport(NativeLibrary.Load(Environment.GetEnvironmentVariable("JAVA_HOME") & "/lib/server/libjvm.so"), "JNI_CreateJavaVM"))(vm, env, New Long() {&H100010008, opt, 0})
        ' The table calls below run on this thread outside any native call, so Env is set here
        ' from the VM's own env.
        JNIEnvHelper.Env = env
        Dim cls = ToRef(JNIHelloWordJNINImpl.clazz.Handle)
        ' If the reference is zero, no natives are registered and main is not run. The exit code
        ' then depends only on whether an exception is pending.
        If cls <> IntPtr.Zero Then
            ' Each name and signature pair must match a native method in the Java class. Each
            ' lambda passes 0 as the first argument, turns self, cls and object arguments into
            ' handles, and turns object results back into references with ToRef.
            Dim natives = {
                Bind("PrintMessage", "()V", New VoidNative(Sub(e, o) Java_JNIHelloWord_PrintMessage__(0, HandleOf(e, o)))),
                Bind("PrintMessage", "(I)I", New IntNative(Function(e, o, p0) Java_JNIHelloWord_PrintMessage__I(0, HandleOf(e, o), p0))),
                Bind("PrintMessage", "(Ljava/lang/Object;I)Ljava/lang/Object;", New ObjectIntNative(Function(e, o, p0, p1) ToRef(Java_JNIHelloWord_PrintMessage__Ljava_lang_Object_2I(0, HandleOf(e, o), HandleOf(e, p0), p1)))),
                Bind("PrintMessage", "(Ljava/lang/Object;J)Ljava/lang/Object;", New ObjectLongNative(Function(e, o, p0, p1) ToRef(Java_JNIHelloWord_PrintMessage__Ljava_lang_Object_2J(0, HandleOf(e, o), HandleOf(e, p0), p1)))),
                Bind("PrintMessageStatic", "()Ljava/lang/Object;", New ObjectNative(Function(e, c) ToRef(Java_JNIHelloWord_PrintMessageStatic__(0, HandleOf(e, c))))),
                Bind("PrintMessageStatic", "(I)V", New IntVoidNative(Sub(e, c, p0) Java_JNIHelloWord_PrintMessageStatic__I(0, HandleOf(e, c), p0))),
                Bind("PrintMessageStatic", "(Ljava/lang/String;)I", New StringIntNative(Function(e, c, p0) Java_JNIHelloWord_PrintMessageStatic__Ljava_lang_String_2(0, HandleOf(e, c), HandleOf(e, p0))))}
            ' RegisterNatives, slot 215 of the function table.
            Fn(Of RegisterFn)(215)(env, cls, natives, natives.Length)
            ' NewObjectArray, slot 172, with no initial element, so with no arguments the array is
            ' empty.
            Dim array = Fn(Of ArrayFn)(172)(env, args.Length, ToRef(FindClass("java/lang/String").Handle), IntPtr.Zero)
            For i = 0 To args.Length - 1
                ' SetObjectArrayElement, slot 174.
                Fn(Of SetFn)(174)(env, array, i, ToRef(New JString(args(i)).Handle))
            Next
            ' GetStaticMethodID (113) looks up main, and CallStaticVoidMethodA (143) runs it with
            ' the array as its single argument.
            Fn(Of CallFn)(143)(env, cls, Fn(Of MethodFn)(113)(env, cls, "main", "([Ljava/lang/String;)V"), array)
        End If
        ' ExceptionCheck (228) returns 0 when no exception is pending, which gives exit code 0.
        ' Otherwise ExceptionDescribe (16) reports the exception and the exit code is 1.
        If Fn(Of CheckFn)(228)(env) = 0 Then Return 0
        Fn(Of DescribeFn)(16)(env)
        Return 1
    End Function
End Module
