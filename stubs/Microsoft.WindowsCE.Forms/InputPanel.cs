// Stand-in for the Pocket PC's soft keyboard (Microsoft.WindowsCE.Forms.InputPanel),
// a device that no registry serves: it only keeps whether the keyboard is switched on.
using System.ComponentModel;

namespace Microsoft.WindowsCE.Forms
{
	public class InputPanel : Component
	{
		public bool Enabled { get; set; }
	}
}
