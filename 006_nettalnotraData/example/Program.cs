/*
 * Enciphers the first command-line argument, or a built-in string when none is given, and prints
 * the original, enciphered and deciphered forms.
 */
using System;
using net.talnotra.Data;

namespace net.talnotra.Data.Example {
    // EncipheredText の例: 文字列を暗号化し、同じ鍵で元に戻す
    static class Program {
        static void Main(string[] args) {
            string text = args.Length > 0 ? args[0] : "こんにちは、EncipheredText";
            EncipheredText cipher = new EncipheredText("example1", "vector12");

            string enciphered = cipher.GetEnciphered(text);
            Console.WriteLine("元の文字列 : " + text);
            Console.WriteLine("暗号化     : " + enciphered);
            // The same instance deciphers, so both directions use the same two constructor
            // strings.
            Console.WriteLine("復号化     : " + cipher.GetDeciphered(enciphered));
        }
    }
}
