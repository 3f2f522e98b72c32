// The Java class whose natives src/JNIHelloWord.vb implements; main calls each once with an int and a text.
public class JNIHelloWord {
    native void PrintMessage();
    native int PrintMessage(int p0);
    native Object PrintMessage(Object p0, int p1);
    native Object PrintMessage(Object p0, long p1);
    static native Object PrintMessageStatic();
    static native void PrintMessageStatic(int p0);
    static native int PrintMessageStatic(String p0);

    public static void main(String[] args) {
        int n = Integer.parseInt(args[0]);
        String text = args.length > 1 ? args[1] : null;
        JNIHelloWord o = new JNIHelloWord();
        o.PrintMessage();
        System.out.println("PrintMessage(" + n + ") = " + o.PrintMessage(n));
        System.out.println("PrintMessage(" + text + ", " + n + ") = " + o.PrintMessage(text, n));
        System.out.println("PrintMessage(" + text + ", " + n + "L) = " + o.PrintMessage(text, (long) n));
        System.out.println("PrintMessageStatic() = " + PrintMessageStatic());
        PrintMessageStatic(n);
        System.out.println("PrintMessageStatic(" + text + ") = " + PrintMessageStatic(text));
    }
}
