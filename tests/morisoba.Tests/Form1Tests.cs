/*
 * Each test writes an ini, a blank 240x240 skin and a two-square pattern bitmap next to the test
 * assembly, then builds and shows the form, which the tests drive with simulated left taps. A tap
 * in the bottom right square opens the settings panel with the ini's values. There, OK writes the
 * values back and Cancel only hides the panel. A tap in the top left square sends a UDP packet to
 * the ini's address.
 */
using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;

namespace morisoba.Tests
{
	// The remote control's own Form1, tapped as a user taps it.
	class TapForm : Form1
	{
		public void Tap(int x, int y)
		{
			// Calling OnMouseDown directly runs the form's own tap handling without a real
			// pointer.
			OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
		}
	}

	public class Form1Tests : IDisposable
	{
		static readonly string Dir = Path.GetDirectoryName(typeof(Form1).Assembly.Location);
		static readonly string Ini = Path.Combine(Dir, "morisoba.ini");
		static readonly string Skin = Path.Combine(Dir, "skin.bmp");
		static readonly string Pattern = Path.Combine(Dir, "pattern.bmp");
		readonly TapForm form;

		public Form1Tests()
		{
			using (var skin = new Bitmap(240, 240))
				skin.Save(Skin, System.Drawing.Imaging.ImageFormat.Bmp);
			// top left square: number 1; bottom right: 510 (the settings)
			using (var pattern = new Bitmap(240, 240))
			using (var g = Graphics.FromImage(pattern))
			{
				g.Clear(Color.Black);
				g.FillRectangle(new SolidBrush(Color.FromArgb(0, 0, 32)), 0, 0, 120, 120);
				g.FillRectangle(new SolidBrush(Color.FromArgb(255, 255, 200)), 120, 120, 120, 120);
				pattern.Save(Pattern, System.Drawing.Imaging.ImageFormat.Bmp);
			}
			// The ini is written before the form is built, so the form picks up these values.
			File.WriteAllLines(Ini, new[] { "PASS=soba", "SKN1=" + Skin, "PTN1=" + Pattern, "ADDR=127.0.0.1" });
			form = new TapForm();
			form.Show();
		}

		public void Dispose()
		{
			// Only the form is released; the files stay and the next constructor overwrites them.
			form.Dispose();
		}

		[Fact]
		public void StartReadsTheIniAndLoadsThePictures()
		{
			Assert.False(form.Panel1.Visible);
			// (200, 200) falls in the bottom right square of the pattern.
			form.Tap(200, 200);
			Assert.True(form.Panel1.Visible);
			Assert.Equal("soba", form.TextBox1.Text);
			Assert.Equal(Skin, form.TextBox2.Text);
			Assert.Equal(Pattern, form.TextBox3.Text);
		}

		[Fact]
		public void SettingsOkSavesToTheIniAndCancelCloses()
		{
			string skin2 = Path.Combine(Dir, "skin2.bmp");
			File.Copy(Skin, skin2, true);
			form.Tap(200, 200);
			form.TextBox1.Text = "udon";
			form.TextBox2.Text = skin2;
			form.Button1.PerformClick();
			Assert.False(form.Panel1.Visible);
			string[] ini = File.ReadAllLines(Ini);
			Assert.Contains("PASS=udon", ini);
			Assert.Contains("SKN1=" + skin2, ini);
			Assert.Contains("PTN1=" + Pattern, ini);

			form.Tap(200, 200);
			form.Button2.PerformClick();
			Assert.False(form.Panel1.Visible);

			// an ini that another program holds open is left as it was
			using (File.Open(Ini, FileMode.Open, FileAccess.Read, FileShare.None))
			{
				form.Tap(200, 200);
				form.TextBox1.Text = "soba";
				form.Button1.PerformClick();
			}
			// The earlier "udon" survives because the file was locked when "soba" was submitted.
			Assert.Contains("PASS=udon", File.ReadAllLines(Ini));
		}

		[Fact]
		public void TapSendsTheNumberWithThePasswordChecksum()
		{
			using (var receiver = new UdpClient(new IPEndPoint(IPAddress.Loopback, 15075)))
			{
				// The timeout makes a packet that never arrives fail the test instead of hanging
				// it.
				receiver.Client.ReceiveTimeout = 5000;
				form.Tap(10, 10);
				IPEndPoint from = null;
				byte[] packet = receiver.Receive(ref from);
				Assert.Equal(new byte[] { 0xE3, 0x2A, 0x9E, 0x25, 0, 1 }, packet);
				Assert.Equal(15074, from.Port);

				form.Tap(200, 200);
				form.Tap(10, 10);
				// While the settings panel is open, the number tap sends nothing.
				Assert.Equal(0, receiver.Available);
			}
		}
	}
}
