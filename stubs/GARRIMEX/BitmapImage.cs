// Plain stand-in for WPF's BitmapImage, which Mono lacks: it only holds the encoded image stream that
// the plug-in hands the host.
using System.IO;

namespace System.Windows.Media.Imaging
{
	public class BitmapImage
	{
		public Stream StreamSource { get; set; }
		public void BeginInit() { }
		public void EndInit() { }
	}
}
