// Stands in for ADO's Stream: bytes held in memory and saved to a file.
using System.IO;

namespace ADODB
{
    public class StreamClass : Stream
    {
        private readonly MemoryStream data = new MemoryStream();

        public void Write(byte[] Buffer)
        {
            data.Write(Buffer, 0, Buffer.Length);
        }

        public void SaveToFile(string FileName, SaveOptionsEnum Options = SaveOptionsEnum.adSaveCreateNotExist)
        {
            FileMode mode = Options == SaveOptionsEnum.adSaveCreateOverWrite ? FileMode.Create : FileMode.CreateNew;
            using (FileStream file = new FileStream(FileName, mode))
            {
                data.WriteTo(file);
            }
        }
    }
}
