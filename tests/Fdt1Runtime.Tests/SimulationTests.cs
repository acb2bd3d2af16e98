using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using HMI.Runtime.FDT1;
using MIDETRA.DTM.PrivateFunctions;
using Xunit;

namespace Fdt1Runtime.Tests
{
    /// <summary>
    /// The Profibus simulation plug-in (046) opened by the DTM through the FDT1 loader, in process,
    /// with the function arguments of an AI, TOT or AO block; the device holds every argument's
    /// communication item.
    /// </summary>
    [Collection("WinForms")]
    public class SimulationTests
    {
        private static readonly string[] Quality = { "0:Bad", "64:Uncertain", "128:Good" };
        private static readonly string[] Status = { "0:Non specific", "1:Other" };
        private static readonly string[] Modes = { "8:Auto", "16:Manual", "128:Out of service" };
        private static readonly string[] Units = { "1001:$Unit.degC", "1342:%" };
        private static readonly string[] OnOff = { "0:Off", "1:On" };
        private static readonly string[] Channels = { "1:Channel 1", "2:Channel 2" };

        // The plug-in's arguments of each block type, by the indices of Profibus.Param*, and the
        // display lists at their indices.
        private static readonly Dictionary<int, (string[] Values, Dictionary<int, string[]> Lists)> Blocks = new Dictionary<int, (string[], Dictionary<int, string[]>)>
        {
            [0] = (new[] { "0", "10", "128", "0", "0", "1001", "10.5", "128", "0", "16", "16", "0", "0", "0", "100", "0", "100", "90", "80", "10", "20", "2", "1", "1", "1001", "1342" },
                   new Dictionary<int, string[]> { [2] = Quality, [3] = Status, [4] = OnOff, [5] = Units, [7] = Quality, [8] = Status, [9] = Modes, [10] = Modes, [11] = OnOff, [21] = Channels }),
            [1] = (new[] { "1", "5", "128", "0", "1342", "16", "16", "0", "0", "0", "0", "90", "80", "10", "20", "1" },
                   new Dictionary<int, string[]> { [2] = Quality, [3] = Status, [4] = Units, [5] = Modes, [6] = Modes, [7] = OnOff, [8] = OnOff, [9] = OnOff }),
            [2] = (new[] { "2", "5", "128", "0", "1342", "16", "16", "0", "0", "0", "100", "1342", "0", "100", "1", "1" },
                   new Dictionary<int, string[]> { [2] = Quality, [3] = Status, [4] = Units, [5] = Modes, [6] = Modes, [7] = OnOff, [14] = Channels })
        };

        private readonly Device device = new Device();
        private readonly AppEnvironment env;
        private Form form;

        public SimulationTests()
        {
            env = new AppEnvironment(device);
        }

        /// <summary>
        /// Opens the screen of the block in a window. The device's OUT value is 33.3 where the
        /// arguments say otherwise; it lacks the item named by missingItem.
        /// </summary>
        private Control Open(int blockType, string missingItem = "")
        {
            var block = Blocks[blockType];
            var arguments = new List<IFunctionArgument>
            {
                new FunctionArgument("Assembly", "Simulation.UI.WinForms"),
                new FunctionArgument("View", "Simulation.UI.WinForms.EntryPoint"),
                new FunctionArgument("Bus", "2"),
                new FunctionArgument("Contract", "")
            };
            for (int i = 0; i < block.Values.Length; i++)
            {
                block.Lists.TryGetValue(i, out string[] list);
                arguments.Add(new FunctionArgument("P" + i, block.Values[i], i == 0 ? "" : "P" + i, list ?? new string[0]));
                device.Values["P" + i] = block.Values[i];
            }
            device.Values[blockType == 0 ? "P6" : "P1"] = "33.3";
            device.Values.TryRemove(missingItem, out string missing);

            IExternGUIControl holder = Fdt1PluginLoader.LoadPlugin(arguments.ToArray(), env);
            form = new Form { Width = 900, Height = 700 };
            form.Controls.Add(holder.ExternControl);
            holder.ExternControl.Dock = DockStyle.Fill;
            form.Show();
            return holder.ExternControl;
        }

        private static T Find<T>(Control screen, string name) where T : Control
        {
            return (T)screen.Controls.Find(name, true).Single();
        }

        /// <summary>
        /// Mono's WinForms does not follow the view models' PropertyChanged, so the screen's
        /// bindings are read here, as they read themselves on Windows.
        /// </summary>
        private static bool Shows(Control screen, string textBox, string text)
        {
            ReadBindings(screen);
            return Find<TextBox>(screen, textBox).Text == text;
        }

        private static void ReadBindings(Control control)
        {
            foreach (Binding binding in control.DataBindings)
            {
                binding.ReadValue();
            }
            foreach (Control child in control.Controls)
            {
                ReadBindings(child);
            }
        }

        [Fact]
        public void Screens_OpenAndShowTheSimulationDataOfTheDevice()
        {
            foreach (int blockType in Blocks.Keys)
            {
                Control screen = Open(blockType);
                Fdt1RuntimeTests.WaitFor(() => Shows(screen, "tbx_OutValue", "33.3"));
                Assert.Equal("Write to device", Find<Button>(screen, "btn_WriteToDevice").Text);
                form.Close();
            }
        }

        [Fact]
        public void AnalogInput_WritesTheTargetModeAndSimulationValuesAndReadsThemBack()
        {
            Control screen = Open(0);
            var simulationValue = Find<TextBox>(screen, "tbx_SimValue");
            Fdt1RuntimeTests.WaitFor(() => Shows(screen, "tbx_OutValue", "33.3"));

            simulationValue.Text = "42";
            simulationValue.DataBindings["Text"].WriteValue();
            var targetMode = Find<ComboBox>(screen, "cbx_TargetMode");
            targetMode.SelectedIndex = 0;
            targetMode.DataBindings["SelectedIndex"].WriteValue();
            var simulationEnabled = Find<ComboBox>(screen, "cbx_SimEnabled");
            simulationEnabled.SelectedIndex = 1;
            simulationEnabled.DataBindings["SelectedIndex"].WriteValue();
            device.Values["P6"] = "34.5";
            Find<Button>(screen, "btn_WriteToDevice").PerformClick();

            Fdt1RuntimeTests.WaitFor(() => Shows(screen, "tbx_OutValue", "34.5"));
            Assert.Equal(new[] { "42", "8", "1" }, new[] { device.Values["P1"], device.Values["P10"], device.Values["P4"] });
            Assert.Equal("42.0", simulationValue.Text);
            Assert.Empty(env.Messages);
            form.Close();
        }

        [Fact]
        public void Screen_ShowsTheDeviceErrorThroughTheEnvironment()
        {
            Control screen = Open(2, "P1");

            Fdt1RuntimeTests.WaitFor(() => env.Messages.Count == 1);
            Assert.Equal("Simulation: Unable to read the simulation values from the device.", env.Messages[0]);
            Assert.True(screen.Controls[1].Enabled);
            form.Close();
        }
    }
}
