/*
 * Runs a Windows CE form that shows a skin bitmap and turns taps into numbered commands sent over
 * UDP. On load it reads a password and two bitmap paths from morisoba.ini beside the executable
 * through ini_mini, then Skin_Init loads the skin for painting and a pattern bitmap whose pixel
 * colour under each tap is reduced to a number from 0 to 511. chkNum routes that number: 511
 * exits, 510 opens the settings panel, and 1 to 500 go to SendNum, which builds a six-byte packet
 * from a vbcrc checksum of the password plus the number. The settings panel edits the password and
 * paths, and its OK button writes them back with ini_mini.Wini.
 */
using Microsoft.VisualBasic;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;

namespace morisoba
{
	public class Form1 : System.Windows.Forms.Form
	{

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		//メモ : 以下のプロシージャは Windows フォーム デザイナで必要です。
		//Windows フォーム デザイナを使って変更できます。  
		//コード エディタは使わないでください。
		private System.Windows.Forms.Panel _Panel1;
		private System.Windows.Forms.Button _Button1;
		private System.Windows.Forms.Button _Button2;
		private System.Windows.Forms.TextBox _TextBox1;
		private System.Windows.Forms.Label _Label1;
		private Microsoft.WindowsCE.Forms.InputPanel _InputPanel1;
		private System.Windows.Forms.TextBox _TextBox2;
		private System.Windows.Forms.TextBox _TextBox3;
		private System.Windows.Forms.OpenFileDialog _OpenFileDialog1;
		private System.Windows.Forms.Button _Button3;
		private System.Windows.Forms.Button _Button4;
		private System.Windows.Forms.Label _Label2;
		private System.Windows.Forms.Label _Label3;
		/// <summary>
		/// Graphics created over imgForm by Skin_Init; painting draws imgForm itself.
		/// </summary>
		private System.Drawing.Graphics gForm;
		private System.Drawing.Bitmap imgForm;
		/// <summary>
		/// Colour map read on each tap; null until Skin_Init succeeds, which makes taps do nothing.
		/// </summary>
		private System.Drawing.Bitmap imgPtn;
		private int N;
		/// <summary>
		/// Password from the PASS key; an empty value makes load and Cancel ask the user to set
		/// one.
		/// </summary>
		private string Pass;
		private string iniFN;
		private string sknFN;
		private string ptnFN;
		private vbcrc crc;

		public static void Main()
		{
			System.Windows.Forms.Application.Run(new Form1());
		}

		/// <summary>
		/// Handlers are wired and crc created before InitializeComponent, because assigning the
		/// controls through their properties attaches the button and focus handlers.
		/// </summary>
		public Form1()
		{
			this.Load += new System.EventHandler(this.Form1_Load);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Form1_Paint);
			this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Form1_MouseDown);

			crc = new vbcrc();

			InitializeComponent();
		}

		/// <summary>
		/// Every editing control sits in Panel1, which starts hidden and serves as the settings
		/// screen.
		/// </summary>
		void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Form1));
			this.Panel1 = new System.Windows.Forms.Panel();
			this.Label1 = new System.Windows.Forms.Label();
			this.TextBox1 = new System.Windows.Forms.TextBox();
			this.Button2 = new System.Windows.Forms.Button();
			this.Button1 = new System.Windows.Forms.Button();
			this.InputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel();
			this.TextBox2 = new System.Windows.Forms.TextBox();
			this.TextBox3 = new System.Windows.Forms.TextBox();
			this.OpenFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.Button3 = new System.Windows.Forms.Button();
			this.Button4 = new System.Windows.Forms.Button();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.Panel1.BackColor = System.Drawing.SystemColors.Control;
			this.Panel1.Controls.Add(this.Label3);
			this.Panel1.Controls.Add(this.Label2);
			this.Panel1.Controls.Add(this.Button4);
			this.Panel1.Controls.Add(this.Button3);
			this.Panel1.Controls.Add(this.TextBox3);
			this.Panel1.Controls.Add(this.TextBox2);
			this.Panel1.Controls.Add(this.Label1);
			this.Panel1.Controls.Add(this.TextBox1);
			this.Panel1.Controls.Add(this.Button2);
			this.Panel1.Controls.Add(this.Button1);
			this.Panel1.Location = new System.Drawing.Point(8, 8);
			this.Panel1.Size = new System.Drawing.Size(224, 256);
			this.Panel1.Visible = false;
			this.Label1.Location = new System.Drawing.Point(8, 12);
			this.Label1.Size = new System.Drawing.Size(56, 16);
			this.Label1.Text = "パスワード";
			this.TextBox1.Location = new System.Drawing.Point(72, 8);
			this.TextBox1.Size = new System.Drawing.Size(144, 19);
			this.TextBox1.Text = "";
			this.Button2.Location = new System.Drawing.Point(128, 224);
			this.Button2.Size = new System.Drawing.Size(72, 24);
			this.Button2.Text = "キャンセル";
			this.Button1.Location = new System.Drawing.Point(24, 224);
			this.Button1.Size = new System.Drawing.Size(72, 24);
			this.Button1.Text = "OK";
			this.TextBox2.Location = new System.Drawing.Point(16, 56);
			this.TextBox2.ReadOnly = true;
			this.TextBox2.Size = new System.Drawing.Size(176, 19);
			this.TextBox2.Text = "";
			this.TextBox3.Location = new System.Drawing.Point(16, 104);
			this.TextBox3.ReadOnly = true;
			this.TextBox3.Size = new System.Drawing.Size(176, 19);
			this.TextBox3.Text = "";
			this.Button3.Location = new System.Drawing.Point(192, 56);
			this.Button3.Size = new System.Drawing.Size(24, 19);
			this.Button3.Text = "...";
			this.Button4.Location = new System.Drawing.Point(192, 104);
			this.Button4.Size = new System.Drawing.Size(24, 19);
			this.Button4.Text = "...";
			this.Label2.Location = new System.Drawing.Point(8, 40);
			this.Label2.Size = new System.Drawing.Size(96, 16);
			this.Label2.Text = "スキンファイル";
			this.Label3.Location = new System.Drawing.Point(8, 88);
			this.Label3.Size = new System.Drawing.Size(88, 16);
			this.Label3.Text = "パターンファイル";
			this.Controls.Add(this.Panel1);
			this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
			this.Text = "もりそば";

		}

		internal virtual System.Windows.Forms.Panel Panel1
		{
			get
			{
				return _Panel1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Panel1 != null)
				{
				}
				_Panel1 = value;
				if (_Panel1 != null)
				{
				}
			}
		}
		/// <summary>
		/// Setter detaches Button1_Click from the old button and attaches it to the new one, so
		/// replacing the control keeps exactly one handler.
		/// </summary>
		internal virtual System.Windows.Forms.Button Button1
		{
			get
			{
				return _Button1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Button1 != null)
				{
					_Button1.Click -= Button1_Click;
				}
				_Button1 = value;
				if (_Button1 != null)
				{
					_Button1.Click += Button1_Click;
				}
			}
		}
		internal virtual System.Windows.Forms.Button Button2
		{
			get
			{
				return _Button2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Button2 != null)
				{
					_Button2.Click -= Button2_Click;
				}
				_Button2 = value;
				if (_Button2 != null)
				{
					_Button2.Click += Button2_Click;
				}
			}
		}
		/// <summary>
		/// Same handler swap as the buttons, for the focus events that toggle the soft keyboard.
		/// </summary>
		internal virtual System.Windows.Forms.TextBox TextBox1
		{
			get
			{
				return _TextBox1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_TextBox1 != null)
				{
					_TextBox1.LostFocus -= TextBox1_LostFocus;
					_TextBox1.GotFocus -= TextBox1_GotFocus;
				}
				_TextBox1 = value;
				if (_TextBox1 != null)
				{
					_TextBox1.LostFocus += TextBox1_LostFocus;
					_TextBox1.GotFocus += TextBox1_GotFocus;
				}
			}
		}
		internal virtual System.Windows.Forms.Label Label1
		{
			get
			{
				return _Label1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Label1 != null)
				{
				}
				_Label1 = value;
				if (_Label1 != null)
				{
				}
			}
		}
		internal virtual Microsoft.WindowsCE.Forms.InputPanel InputPanel1
		{
			get
			{
				return _InputPanel1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_InputPanel1 != null)
				{
				}
				_InputPanel1 = value;
				if (_InputPanel1 != null)
				{
				}
			}
		}
		internal virtual System.Windows.Forms.TextBox TextBox2
		{
			get
			{
				return _TextBox2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_TextBox2 != null)
				{
				}
				_TextBox2 = value;
				if (_TextBox2 != null)
				{
				}
			}
		}
		internal virtual System.Windows.Forms.TextBox TextBox3
		{
			get
			{
				return _TextBox3;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_TextBox3 != null)
				{
				}
				_TextBox3 = value;
				if (_TextBox3 != null)
				{
				}
			}
		}
		internal virtual System.Windows.Forms.OpenFileDialog OpenFileDialog1
		{
			get
			{
				return _OpenFileDialog1;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_OpenFileDialog1 != null)
				{
				}
				_OpenFileDialog1 = value;
				if (_OpenFileDialog1 != null)
				{
				}
			}
		}
		internal virtual System.Windows.Forms.Button Button3
		{
			get
			{
				return _Button3;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Button3 != null)
				{
					_Button3.Click -= Button3_Click;
				}
				_Button3 = value;
				if (_Button3 != null)
				{
					_Button3.Click += Button3_Click;
				}
			}
		}
		internal virtual System.Windows.Forms.Button Button4
		{
			get
			{
				return _Button4;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Button4 != null)
				{
					_Button4.Click -= Button4_Click;
				}
				_Button4 = value;
				if (_Button4 != null)
				{
					_Button4.Click += Button4_Click;
				}
			}
		}
		internal virtual System.Windows.Forms.Label Label2
		{
			get
			{
				return _Label2;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Label2 != null)
				{
				}
				_Label2 = value;
				if (_Label2 != null)
				{
				}
			}
		}
		internal virtual System.Windows.Forms.Label Label3
		{
			get
			{
				return _Label3;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_Label3 != null)
				{
				}
				_Label3 = value;
				if (_Label3 != null)
				{
				}
			}
		}
		private void Form1_Load(object sender, System.EventArgs e)
		{
			string exedir;
			System.Drawing.Rectangle workingRectangle;
			Screen scr;

			scr = Screen.PrimaryScreen;
			workingRectangle = scr.WorkingArea;
			int dw = workingRectangle.Width;
			int dh = workingRectangle.Height;

			// The ini file and default bitmaps are looked up in the executable's own directory.
			exedir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
			iniFN = exedir + "\\morisoba.ini";
			Pass = ini_mini.Gini("PASS", "", iniFN);
			sknFN = ini_mini.Gini("SKN1", exedir + "\\def.bmp", iniFN);
			ptnFN = ini_mini.Gini("PTN1", exedir + "\\def_p.bmp", iniFN);
			// With no password stored, the settings panel is opened first; Skin_Init still runs
			// afterwards.
			if (Pass == "")
			{
				Interaction.MsgBox("パスワードの設定を行って下さい", MsgBoxStyle.Information);
				Setting_Open();
			}
			Skin_Init();
		}
		private void Form1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Taps outside the pattern bitmap's bounds are ignored, so GetPixel is never given an
			// out-of-range point.
			if (imgPtn != null && (e.X < imgPtn.Width & e.Y < imgPtn.Height))
			{
				int R;
				int G;
				int B;
				Color p = imgPtn.GetPixel(e.X, e.Y);
				// Each channel keeps its top three bits (0 to 7); e.g. colour (255,128,0) gives 7,
				// 4, 0 and N = 7*64 + 4*8 + 0 = 480.
				R = p.R / 32;
				G = p.G / 32;
				B = p.B / 32;
				int N = R * 64 + G * 8 + B;
				chkNum(N);
			}
		}
		private void Form1_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			if (imgForm != null)
			{
				e.Graphics.DrawImage(imgForm, 0, 0);
			}
		}
		public void chkNum(int N)
		{
			// Taps count only while the settings panel is hidden.
			if (Panel1.Visible == false)
			{
				switch (N)
				{
					case 511:
						Application.Exit();
						break;
					case 510:
						Setting_Open();
						break;
					default:
						// 0 (black) and 501 to 509 fall through and send nothing.
						if ((N >= 1) & (N <= 500))
						{
							SendNum(N);
						}
						break;
				}
			}
		}
		public void SendNum(int N)
		{
			int c;
			// Key is a CRC of the hex text of the password's CRC, so the password itself never
			// goes on the wire.
			string t = Conversion.Hex(crc.crc(Pass, Pass.Length));
			c = crc.crc(t, t.Length);
			byte[] sbuf = new byte[6];
			// Bytes 0 to 3 carry the key big-endian; bytes 4 and 5 carry N big-endian, e.g. N =
			// 300 = 0x012C gives 0x01, 0x2C.
			sbuf[0] = (byte)((c & 0xff000000) >> 24);
			sbuf[1] = (byte)((c & 0xff0000) >> 16);
			sbuf[2] = (byte)((c & 0xff00) >> 8);
			sbuf[3] = (byte)(c & 0xff);
			sbuf[4] = (byte)((N & 0xff00) >> 8);
			sbuf[5] = (byte)(N & 0xff);
			UDPClient2 UDP;
			// Target address comes from the ADDR key, else the broadcast address; it is sent from
			// local port 15074 to port 15075.
			IPEndPoint remoteEP = new IPEndPoint(IPAddress.Parse(ini_mini.Gini("ADDR", IPAddress.Broadcast.ToString(), iniFN)), 15075);
			UDP = new UDPClient2(15074);
			try
			{
				UDP.Send(sbuf, 6, remoteEP);
				// Waits one second before closing the socket, which also blocks the UI thread for
				// that time.
				System.Threading.Thread.Sleep(1000);
			}
			finally
			{
				UDP.Close();
			}
			UDP = null;
		}
		public void Setting_Open()
		{
			TextBox1.Text = Pass;
			TextBox2.Text = sknFN;
			TextBox3.Text = ptnFN;
			Panel1.Visible = true;
		}
		/// <summary>
		/// Loads both bitmaps; if either file fails, the message asks the user to check the
		/// settings and the panel is reopened.
		/// </summary>
		public void Skin_Init()
		{
			try
			{
				imgForm = new System.Drawing.Bitmap(sknFN);
				imgPtn = new System.Drawing.Bitmap(ptnFN);
				gForm = System.Drawing.Graphics.FromImage(imgForm);
				// Refresh forces Form1_Paint to draw the new skin immediately.
				this.Refresh();
				Panel1.Visible = false;
			}
			catch (Exception ex)
			{
				Interaction.MsgBox("ファイルの読み込みに失敗しました" + "\r\n" + "設定を見直して下さい", MsgBoxStyle.Critical);
				Setting_Open();
			}
		}
		/// <summary>
		/// OK always saves the password, but rewrites the paths and reloads bitmaps only when a
		/// path differs from the current one.
		/// </summary>
		private void Button1_Click(object sender, System.EventArgs e)
		{
			Panel1.Visible = false;
			Pass = TextBox1.Text;
			ini_mini.Wini("PASS", Pass, iniFN);
			if ((sknFN != TextBox2.Text) | (ptnFN != TextBox3.Text))
			{
				sknFN = TextBox2.Text;
				ptnFN = TextBox3.Text;
				ini_mini.Wini("SKN1", sknFN, iniFN);
				ini_mini.Wini("PTN1", ptnFN, iniFN);
				Skin_Init();
			}
		}
		/// <summary>
		/// Cancel leaves the stored values untouched; Setting_Open refills the boxes from them next
		/// time.
		/// </summary>
		private void Button2_Click(object sender, System.EventArgs e)
		{
			if (Pass != "")
			{
				Panel1.Visible = false;
			}
			else
			{
				Interaction.MsgBox("パスワードの設定を行って下さい", MsgBoxStyle.Information);
			}
		}
		/// <summary>
		/// Shows the soft input panel only while the password box has focus.
		/// </summary>
		private void TextBox1_GotFocus(object sender, System.EventArgs e)
		{
			InputPanel1.Enabled = true;
		}
		private void TextBox1_LostFocus(object sender, System.EventArgs e)
		{
			InputPanel1.Enabled = false;
		}
		/// <summary>
		/// Dialog starts at the current path, and the box changes only when the user confirms.
		/// </summary>
		private void Button3_Click(object sender, System.EventArgs e)
		{
			OpenFileDialog1.FileName = TextBox2.Text;
			if (OpenFileDialog1.ShowDialog() == DialogResult.OK)
			{
				TextBox2.Text = OpenFileDialog1.FileName;
			}
		}
		private void Button4_Click(object sender, System.EventArgs e)
		{
			OpenFileDialog1.FileName = TextBox3.Text;
			if (OpenFileDialog1.ShowDialog() == DialogResult.OK)
			{
				TextBox3.Text = OpenFileDialog1.FileName;
			}
		}
	}

	/// <summary>
	/// Minimal key=value ini reader and writer with no sections.
	/// </summary>
	public class ini_mini
	{
		/// <summary>
		/// Returns the value after the first "=" on the first line whose key matches exactly, or
		/// DefTxt if the file or key is missing.
		/// </summary>
		public static string Gini(string KeyN, string DefTxt, string FN)
		{
			StreamReader f;
			System.IO.FileStream filG;
			string[] s;
			string rdT;
			string Ret = DefTxt;

			if (File.Exists(FN))
			{
				filG = new System.IO.FileStream(FN, System.IO.FileMode.Open);
				f = new StreamReader(filG);
				do
				{
					rdT = f.ReadLine();
					// Limit of 2 keeps any further "=" inside the value.
					s = Strings.Split(rdT, "=", 2);
					if (s[0] == KeyN)
					{
						Ret = s[1];
						break;
					}
				} while (!(rdT == null));
				f.Close();
				filG.Close();
			}

			return Ret;
		}
		/// <summary>
		/// Rewrites the whole file through FN + ".new", replacing the key's line or appending it at
		/// the end.
		/// </summary>
		public static void Wini(string KeyN, string txt, string FN)
		{
			StreamReader Frd = null; //読込
			StreamWriter Fo = null; //書込
			string[] s;
			string rdT;
			bool rep_f = false;
			bool done = false;

			if (File.Exists(FN))
			{
				try
				{
					Frd = new StreamReader(FN);
					Fo = new StreamWriter(FN + ".new");

					do
					{
						rdT = Frd.ReadLine();
						s = Strings.Split(rdT, "=");
						if (s[0] == KeyN)
						{
							rep_f = true;
							Fo.WriteLine(KeyN + "=" + txt);
						}
						else if (!string.IsNullOrEmpty(rdT))
						{
							// Other non-empty lines are copied unchanged, so blank lines are
							// dropped on each write.
							Fo.WriteLine(rdT);
						}
					} while (!(rdT == null));
					//書込むキーナンバーが見つからない場合
					if (!rep_f)
					{
						Fo.WriteLine(KeyN + "=" + txt);
					}
					done = true;
				}
				catch (Exception e)
				{
				}
				finally
				{
					Fo?.Close();
					Frd?.Close();
					// The original is replaced only if the copy finished; after an exception it
					// stays as it was.
					if (done)
					{
						File.Delete(FN);
						File.Move(FN + ".new", FN);
					}
				}
			}
			else //新規作成
			{
				// If the file does not exist yet, it is created holding just this key.
				try
				{
					Fo = new StreamWriter(FN);
					Fo.WriteLine(KeyN + "=" + txt);
				}
				catch (Exception e)
				{
				}
				finally
				{
					Fo?.Close();
				}
			}
		}
	}
	/// <summary>
	/// UdpClient bound to a fixed local port.
	/// </summary>
	public class UDPClient2 : System.Net.Sockets.UdpClient
	{
		public UDPClient2(int port)
			: base(port)
		{

		}
		/// <summary>
		/// Returns null instead of blocking when no datagram is waiting.
		/// </summary>
		public byte[] Receive(ref IPEndPoint remoteEP)
		{
			byte[] ret= null;
			if (Client.Available != 0)
			{
				ret = base.Receive(ref remoteEP);
			}
			return ret;
		}
	}
	/// <summary>
	/// Table-driven 32-bit CRC over a string's character codes, using polynomial constant
	/// 0xEDB88320.
	/// </summary>
	public class vbcrc
	{
		long[] crc_table;
		int crc_table_computed;
		public vbcrc()
		{
			crc_table = new long[256 + 1];
			crc_table_computed = 0;
		}
		public void make_crc_table()
		{
			int c;
			int n, k;
			for (n = 0; n <= 255; n++)
			{
				c = n;
				for (k = 0; k <= 7; k++)
				{
					if ((c & 1) != 0)
					{
						// Shifts here are signed int shifts, so the bit shifted in from the left
						// copies the sign bit.
						c = unchecked((int)0xedb88320) ^ (c >> 1);
					}
					else
					{
						c = c >> 1;
					}
				}
				crc_table[n] = c;
			}
			crc_table_computed = 1;
		}
		public int update_crc(int crc, string buf, long len)
		{
			int c = crc;
			int n;

			// Table is built lazily on first use.
			if (crc_table_computed == 0)
			{
				make_crc_table();
			}
			for (n = 0; n <= (int)(len - 1); n++)
			{
				// Each character's code from Strings.Asc picks a table entry, which is XORed with
				// the running value shifted right by 8.
				c = (int)(crc_table[(c ^ Strings.Asc(buf[n])) & 0xff] ^ (c >> 8));
			}
			return c;
		}
		public int crc(string buf, long len)
		{
			// Starts at -1 (all bits set) and inverts the result.
			return update_crc(-1, buf, len) ^ -1;
		}
	}
}
