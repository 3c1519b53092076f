/*
 * Encrypts text with DES and returns it as Base64, and turns such Base64 back into text. Each
 * constructor fixes the 8-byte key and IV for the instance. Both methods build a new provider from
 * those two fields on every call. Text is encoded as UTF-8 before encryption and decoded as UTF-8
 * after decryption.
 */
using System;
using System.IO;
using System.Security.Cryptography;

namespace net.talnotra.Data {
    public sealed class EncipheredText {

        //キー 8byte
        private byte[] byteKey;

        //初期化ベクタ 8byte
        private byte[] byteIV;

        /// <summary>
        /// コンストラクタ 1
        /// </summary>
        /// <param name="keyString">8文字以上の暗号鍵</param>
        public EncipheredText(string keyString) {
            byteKey = new byte[9];
            byteIV = new byte[9];

            //鍵長が 8byteより小さかったら例外
            if (keyString.Length < 8) {
                // The key must have at least 8 characters. Only the first 8 are kept, so
                // "abcdefghXYZ" and "abcdefgh" give the same key and IV.
                throw new System.Exception("KEY と IV の長さが不正です");
            }

            //鍵の8byte目までを使用
            byteKey = System.Text.Encoding.ASCII.GetBytes(keyString.Substring(0, 8));

            //入力した鍵をIVにも利用
            byteIV = byteKey;

        }

        /// <summary>
        /// コンストラクタ 2
        /// </summary>
        /// <param name="keyString">暗号鍵</param>
        /// <param name="ivString">イニシャルベクタ</param>
        public EncipheredText(string keyString, string ivString) {
            byteKey = new byte[9];
            byteIV = new byte[9];

            //暗号鍵とイニシャルベクタの長さが短ければ例外
            if (keyString.Length < 8 | ivString.Length < 8) {
                throw new System.Exception("KEY と IV の長さが不正です");
            }

            //暗号鍵とイニシャルベクタに入れておく
            byteKey = System.Text.Encoding.ASCII.GetBytes(keyString.Substring(0, 8));
            byteIV = System.Text.Encoding.ASCII.GetBytes(ivString.Substring(0, 8));
        }

        /// <summary>
        /// コンストラクタ 3
        /// </summary>
        /// <param name="key">暗号鍵(バイト配列)</param>
        /// <param name="iv">イニシャルベクタ(バイト配列)</param>
        public EncipheredText(byte[] key, byte[] iv) {
            byteKey = new byte[9];
            byteIV = new byte[9];

            //暗号鍵とイニシャルベクタの長さが不正なら例外
            if (key.Length != 8 | iv.Length != 8) {
                throw new System.Exception("KEY と IV の長さが不正です");
            }

            // The caller's arrays are stored without copying, so later changes to them affect
            // later encryptions and decryptions.
            byteKey = key;
            byteIV = iv;
        }
        //暗号化
        public string GetEnciphered(string text) {
            //暗号化における一時作業領域
            MemoryStream msEnciphered = new MemoryStream();

            //暗号化・復号化のラッパーオブジェクト
            CryptoStream csEnciphers;

            //暗号化プロバイダ
            DESCryptoServiceProvider DES = new DESCryptoServiceProvider();

            //暗号化プロバイダに暗号鍵と初期化ベクタをセット
            DES.Key = byteKey;
            DES.IV = byteIV;

            //暗号書き込み先のストリームを生成
            ICryptoTransform encryptor = DES.CreateEncryptor();
            // In write mode, the CryptoStream pushes encrypted bytes into msEnciphered as
            // plaintext is written to it.
            csEnciphers = new CryptoStream(msEnciphered, encryptor, CryptoStreamMode.Write);

            //UTF-8でcsEnciphersにtextをwriteし、csEnciphersの先で暗号化してmsEncipheredへと伝導。
            StreamWriter swCipher = new StreamWriter(csEnciphers, System.Text.Encoding.UTF8);

            //swCipherにtextを書き込み
            swCipher.Write(text);
            // Flush moves the writer's buffered text into the CryptoStream before the final block
            // is closed; otherwise that text would be missing from the output.
            swCipher.Flush();

            //暗号化ストリームのパディングブロック処理
            csEnciphers.FlushFinalBlock();

            //base64に変換してreturn
            return(System.Convert.ToBase64String(msEnciphered.ToArray()));
        }

        //復号化
        public string GetDeciphered(string enciphered) {
            //暗号化・復号化のラッパーオブジェクト
            CryptoStream csDeciphers;

            //暗号化プロバイダ
            DESCryptoServiceProvider DES = new DESCryptoServiceProvider();

            //暗号化プロバイダに暗号鍵と初期化ベクタをセット
            DES.Key = byteKey;
            DES.IV = byteIV;

            //読みだしたbase64デコードしておく
            MemoryStream msEnciphered = new MemoryStream();
            // Input that is not valid Base64 throws here, before any decryption.
            msEnciphered = new MemoryStream(System.Convert.FromBase64String(enciphered));

            //復号化して元のテキストに戻す
            ICryptoTransform decryptor = DES.CreateDecryptor();
            csDeciphers = new CryptoStream(msEnciphered, decryptor, CryptoStreamMode.Read);

            //復号化した文字列を返す。
            StreamReader swDecrypt = new StreamReader(csDeciphers, System.Text.Encoding.UTF8);
            // ReadToEnd pulls every block through the decryptor, which strips the padding. The
            // same key and IV used for encryption are needed to get the text back.
            return(swDecrypt.ReadToEnd());
        }
    }
}
