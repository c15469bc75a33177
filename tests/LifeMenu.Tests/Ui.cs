using System;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LifeMenu.Tests
{
	/// <summary>
	/// Opens a form the way a user does: shows the Menu and clicks one of its buttons. The button's
	/// ShowDialog blocks, so a timer tick inside that dialog's loop hands the opened form to the
	/// test and then closes it.
	/// </summary>
	static class Ui
	{
		const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

		public static Form Open(string button, Action<Form> check)
		{
			Form opened = null;
			Exception error = null;
			using (var menu = new global::Life.Menu())
			using (var timer = new Timer { Interval = 10 })
			{
				menu.Show();
				timer.Tick += delegate {
					timer.Stop();
					foreach (Form f in Application.OpenForms)
						if (f != menu) opened = f;
					try { check(opened); } catch (Exception e) { error = e; }
					opened.Close();
				};
				timer.Start();
				((Button)menu.Controls[button]).PerformClick();
			}
			if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
			return opened;
		}

		public static T Get<T>(object o, string name) { return (T)o.GetType().GetField(name, Any).GetValue(o); }
		public static void Set(object o, string name, object value) { o.GetType().GetField(name, Any).SetValue(o, value); }
		public static object Call(object o, string name, params object[] args) { return o.GetType().GetMethod(name, Any).Invoke(o, args); }
		public static void Click(object form, string button) { Get<Button>(form, button).PerformClick(); }
		public static void Pick(object form, string combo, int index) { Get<ComboBox>(form, combo).SelectedIndex = index; }

		/// <summary>Clicks a Go button whose loop runs until Stop, with the Stop click already queued, so exactly one pass runs.</summary>
		public static void GoOnce(Form form, string go, string stop)
		{
			form.BeginInvoke(new MethodInvoker(() => Click(form, stop)));
			Click(form, go);
		}

		/// <summary>Closes the form from inside its Go loop; true when the close alone ended the loop within two seconds.</summary>
		public static bool CloseEndsGo(Form form, string go)
		{
			bool ended = true;
			using (var timer = new Timer { Interval = 2000 })
			{
				timer.Tick += delegate { timer.Stop(); ended = false; Set(form, "Cancelled", true); };
				timer.Start();
				form.BeginInvoke(new MethodInvoker(form.Close));
				Click(form, go);
			}
			return ended;
		}

		public static int Count(bool[,] grid)
		{
			int n = 0;
			foreach (bool b in grid) if (b) n++;
			return n;
		}
	}

	public class MenuTests
	{
		[Theory]
		[InlineData("StandardButton", typeof(global::Life.Life))]
		[InlineData("DualButton", typeof(global::Life.Life4))]
		[InlineData("ColoursButton", typeof(global::Life.Colours2))]
		[InlineData("Colours2Button", typeof(global::Life.Colours2))]
		[InlineData("btnAlternator", typeof(global::Life.Life4))]
		public void EachButtonOpensItsForm(string button, Type form)
		{
			bool shown = false;
			Form opened = Ui.Open(button, f => shown = f.Visible);
			Assert.IsType(form, opened);
			Assert.True(shown);
			Assert.True(opened.IsDisposed);
		}

		[Fact]
		public void ClosingStandardReleasesItsRunningTimer()
		{
			Form opened = Ui.Open("StandardButton", f => Assert.True(Ui.Get<Timer>(f, "timer").Enabled));
			Assert.False(Ui.Get<Timer>(opened, "timer").Enabled);
		}
	}
}
