/*
 * Keeps a Telerik RadDocking layout and its panes in step with a view model. The layout is saved
 * and restored either in a file under the application data path or in an environment setting named
 * by LayoutId. A view model is attached to a docking control through the DockingUtils attached
 * property, which assigns DockingManager and so restores the saved layout at once. During a load,
 * each pane the control rebuilds raises ElementLoaded, and the handler decodes the pane's
 * serialization tag back into a new view and moves the pane into Panels. AddPanel and RemovePanel
 * identify views by type name plus DataId, and StoreLayout writes the current arrangement back.
 */
using HMI.Core;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using HMI.Utils.Common;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Markup;
using Telerik.Windows.Controls;
using HMI.Controls.WPF.Containers.NotificationContainer;

namespace HMI.Controls.WPF.Containers.DockingGroup
{
	public abstract class DockingGroupViewModel : NotificationObject, IDockingGroupViewModel
	{
		/// <summary>
		/// Selects where StoreLayout and RestoreLayout keep the serialized layout: a file named
		/// after LayoutId, or an environment setting whose name is LayoutId.
		/// </summary>
		public enum LayoutStorageType
		{
			File,
			Settings
		}

		public abstract string LayoutId { get; }

		/// <summary>
		/// Panes owned by this group; AddPanel, RemovePanel, ClearContent and the layout-load
		/// handler are the code here that changes it.
		/// </summary>
		public ObservableCollection<RadPane> Panels { get; } = new ObservableCollection<RadPane>();

		private string layoutFilePath;
		private RadDocking dockingManager;

		public DockingGroupViewModel( IEnvironment environment, LayoutStorageType storage = LayoutStorageType.Settings )
		{
			Environment = environment;
			Storage = storage;
		}

		/// <summary>
		/// Computed once on first use and cached, so a LayoutId that changes later does not move
		/// the file.
		/// </summary>
		private string LayoutFilePath
		{
			get
			{
				if (layoutFilePath == null)
				{
					string fileName = FileUtils.MakeValidFileName( LayoutId );
					layoutFilePath = System.IO.Path.Combine( Environment.AppDataPath, fileName );
				}
				return layoutFilePath;
			}
		}

		public RadDocking DockingManager
		{
			get
			{
				return dockingManager;
			}
			set
			{
				// Detaching from the previous control keeps its later layout loads from feeding
				// panes into this view model.
				if (dockingManager != null)
				{
					dockingManager.ElementLoaded -= OnDockingManagerLoaded;
				}
				dockingManager = value;
				if (dockingManager != null)
				{
					// The handler is attached before RestoreLayout so ElementLoaded fires for the
					// panes the restored layout creates.
					dockingManager.ElementLoaded += OnDockingManagerLoaded;
					RestoreLayout();
				}
			}
		}

		public LayoutStorageType Storage { get; private set; }

		public IEnvironment Environment { get; private set; }

		public void AddPanel( IDockableView view )
		{
			// A pane matches when its view has the same full type name and its view model the same
			// DataId, so two views of one type with different data ids get separate panes.
			RadPane panel = Panels.Where( x => x.Content is IDockableView ).FirstOrDefault( x => x.Content.GetType().FullName == view.GetType().FullName && ( ( IDockableView )x.Content ).ViewModel.DataId == view.ViewModel.DataId );
			// A hidden matching pane is shown again instead of adding a duplicate; a visible match
			// means the view is already present and nothing is added.
			if (panel != null && panel.IsHidden)
			{
				if (panel.Content is IDockableView)
				{
					panel.IsHidden = false;
					return;
				}
				else
				{
					Panels.Remove( panel );
				}
			}
			else if (panel != null)
			{
				return;
			}
			panel = new RadPane();
			// The tag is what SaveLayout writes for this pane and what OnDockingManagerLoaded
			// decodes to rebuild the view after a restore.
			RadDocking.SetSerializationTag( panel, EncodePanelId( view ) );
			panel.Content = view;
			panel.CanFloat = false;
			panel.IsActive = false;
			SetPanelHeader( panel, view.ViewModel );
			Panels.Add( panel );
		}

		private void SetPanelHeader( RadPane panel, IDockableViewModel viewModel )
		{
			// The template binds to Title and IconUri, so the view model itself becomes the header
			// content.
			string tmpl = @"<DataTemplate
                xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""
                xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"">
                    <StackPanel Orientation=""Horizontal"">
                        <Image Margin=""0, 2, 2, 2"" Width=""16"" Height=""16"" Source=""{Binding IconUri}"" />
                        <TextBlock Margin=""2, 2, 2, 0"" Text=""{Binding Title}"" />
                    </StackPanel>
             </DataTemplate>";
			DataTemplate template = XamlReader.Load( System.Xml.XmlReader.Create( new StringReader( tmpl ) ) ) as DataTemplate;
			if (template != null)
			{
				panel.Header = viewModel;
				panel.TitleTemplate = template;
				panel.HeaderTemplate = template;
			}
			else
			{
				// Falls back to a plain text header if the XAML does not load as a DataTemplate.
				panel.Header = viewModel.Title;
			}
		}

		public void RemovePanel( IDockableView view )
		{
			RadPane panel = Panels.Where( x => x.Content is IDockableView ).FirstOrDefault( x => x.Content.GetType().FullName == view.GetType().FullName && ( ( IDockableView )x.Content ).ViewModel.DataId == view.ViewModel.DataId );
			if (panel == null)
				return;
			Panels.Remove( panel );
		}

		public void ClearContent()
		{
			Panels.Clear();
		}

		/// <summary>
		/// Does nothing until a docking control is attached; for Settings storage the layout is
		/// first written to a memory stream and then copied into the environment settings.
		/// </summary>
		public void StoreLayout()
		{
			if (dockingManager == null)
				return;
			using (Stream stream = CreateLayoutStream( true ))
			{
				if (stream == null)
					return;
				dockingManager.SaveLayout( stream );
				if (Storage == LayoutStorageType.Settings)
				{
					StoreEnvironmentSettings( stream );
				}
			}
		}

		public void RestoreLayout()
		{
			if (dockingManager == null)
				return;
			using (Stream stream = CreateLayoutStream( false ))
			{
				if (stream == null)
					return;
				try
				{
					dockingManager.LoadLayout( stream );
				}
				catch (Exception e)
				{
					Core.Logger.Error( "Docking layout restore failed!", e );
				}
			}
		}

		/// <summary>
		/// createIfEmpty is true when saving and false when restoring; restoring with nothing
		/// stored yields null, so the caller skips LoadLayout.
		/// </summary>
		private Stream CreateLayoutStream( bool createIfEmpty )
		{
			if (Storage == LayoutStorageType.File)
			{
				return CreateLayoutStreamFromFile( createIfEmpty );
			}
			else
			{
				return TryCreateLayoutStreamFromEnvironment( createIfEmpty );
			}
		}

		private Stream TryCreateLayoutStreamFromEnvironment( bool createIfEmpty )
		{
			if (Environment == null)
				return null;
			var settings = Environment.LoadSettings();
			var layoutSetting = settings.FirstOrDefault( x => x.Name.Equals( LayoutId ) );
			// A missing setting, or one holding only whitespace, counts as empty when restoring.
			if ((layoutSetting == null || string.Empty.Equals( layoutSetting.Value.Trim() )) &&
				!createIfEmpty)
			{
				return null;
			}
			MemoryStream memoryStream = new MemoryStream();
			StreamWriter sw = new StreamWriter( memoryStream );
			// When saving, the stream starts empty for SaveLayout to fill; when restoring, it
			// holds the stored layout text, rewound so LoadLayout reads from the start.
			sw.Write( layoutSetting == null | createIfEmpty ? string.Empty : layoutSetting.Value );
			sw.Flush();
			memoryStream.Position = 0;
			return memoryStream;
		}

		private Stream CreateLayoutStreamFromFile( bool createIfEmpty )
		{
			if (!File.Exists( LayoutFilePath ) && !createIfEmpty)
				return null;
			// When saving, the file is truncated so a shorter layout keeps no old tail.
			return new FileStream( LayoutFilePath, createIfEmpty ? FileMode.Create : FileMode.OpenOrCreate, FileAccess.ReadWrite );
		}

		private void StoreEnvironmentSettings( Stream stream )
		{
			if (Environment == null)
				return;
			// Reads the whole stream from position zero after SaveLayout has written it, then
			// replaces any existing setting of the same name so one entry per LayoutId remains.
			byte[] b = new byte[stream.Length];
			stream.Position = 0;
			stream.Read( b, 0, ( int )stream.Length );
			string document = Encoding.ASCII.GetString( b );
			var settings = Environment.LoadSettings();
			var layoutSetting = settings.FirstOrDefault( x => x.Name.Equals( LayoutId ) );
			if (layoutSetting != null)
			{
				settings.Remove( layoutSetting );
			}
			layoutSetting = new NameValuePair( LayoutId, document.Substring( 3 ) ); // removing first three characters (stream related issue)
			settings.Add( layoutSetting );
			Environment.SaveSettings( settings );
		}

		/// <summary>
		/// Joins assembly full name, view type full name, DataId and the view's hash code with
		/// colons; for a view of type Ns.PanelView with DataId 7 the tag contains
		/// ":Ns.PanelView:7:" followed by the hash code. DecodePanelId does not read the hash code
		/// back.
		/// </summary>
		private static string EncodePanelId( IDockableView view )
		{
			return
				view.GetType().Assembly.FullName + ":" +
				view.GetType().FullName + ":" +
				view.ViewModel.DataId + ":" +
				view.GetHashCode().ToString();
		}

		/// <summary>
		/// Returns null for a null tag or one with fewer than four colon-separated parts; otherwise
		/// loads the assembly and creates the view through a constructor taking the data id string
		/// and this group.
		/// </summary>
		private IDockableView DecodePanelId( string panelId )
		{
			if (panelId == null)
				return null;
			string[] ids = panelId.Split( ':' );
			if (ids.Count() < 4)
			{
				return null;
			}
			string assembly = ids[0];
			string type = ids[1];
			string id = ids[2];

			var asm = System.Reflection.Assembly.Load( assembly );
			IDockableView view = ( IDockableView )Activator.CreateInstance(
				asm.GetType( type ),
				id,
				this );
			return view;
		}

		private void OnDockingManagerLoaded( object sender, LayoutSerializationEventArgs e )
		{
			// The work is queued on the application dispatcher instead of running inside the event
			// handler itself.
			System.Windows.Application.Current.Dispatcher.InvokeAsync( () =>
			{
				var panel = e.AffectedElement as RadPane;
				if (panel == null || panel.IsHidden)
					return;

				// A pane whose tag cannot be decoded is removed from the layout, since no view is
				// created for it.
				var view = DecodePanelId( e.AffectedElementSerializationTag );
				if (view == null)
				{
					panel.RemoveFromParent();
					return;
				}
				panel.Content = view;

				panel.CanFloat = false;
				panel.IsActive = false;
				SetPanelHeader( panel, view.ViewModel );
				// The pane is detached from where the loader placed it and re-added through
				// Panels, so it is held like panes from AddPanel.
				panel.RemoveFromParent();
				Panels.Add( panel );
			} );
		}
	}

	internal static class DockingUtils
	{
		/// <summary>
		/// Meant to be set on a RadDocking with a DockingGroupViewModel as value; null values,
		/// other targets and other value types are ignored.
		/// </summary>
		public static readonly DependencyProperty IsContentTakenProperty = DependencyProperty.RegisterAttached
				( "IsContentTaken"
				, typeof( Object )
				, typeof( DockingUtils )
				, new PropertyMetadata( OnIsContentTakenChanged )
				);

		public static object GetIsContentTaken( DependencyObject obj )
		{
			return obj.GetValue( IsContentTakenProperty );
		}

		public static void SetIsContentTaken( DependencyObject obj, object value )
		{
			obj.SetValue( IsContentTakenProperty, value );
		}

		private static void OnIsContentTakenChanged( DependencyObject d, DependencyPropertyChangedEventArgs e )
		{
			if (e.NewValue == null)
				return;
			RadDocking dockingManager = d as RadDocking;
			if (dockingManager == null)
				return;
			var dockableContainerViewModel = e.NewValue as DockingGroupViewModel;
			if (dockableContainerViewModel == null)
				return;
			// DockingManager is set before DataContext, so the saved layout is restored before the
			// control receives the view model as its DataContext.
			dockableContainerViewModel.DockingManager = dockingManager;
			dockingManager.DataContext = dockableContainerViewModel;
		}
	}
}
