/*
 * Shows and edits how event groups and single events map to categories, and drives reading,
 * writing and resetting that mapping through the mapping transmission. The constructor takes its
 * services from the config, builds the category and event group view models, subscribes to
 * connection and mapping-state events, and then schedules a first read. When the user changes a
 * category's presence or an event's enablement, the whole info set is written to the
 * transmission's arguments. When the state becomes Read or Default, ExternalUpdate writes the
 * mapping to the payload and refreshes every group. The shared isMassUpdate flag keeps those
 * refreshes from being written back as user edits, and the commands' availability depends on the
 * current state and the device connection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using NotificationContainer = HMI.Controls.WPF.Containers.NotificationContainer;
using HMI.Core.Infrastructure;
using HMI.UI.Utils;
using NE107.Business.Configuration;
using NE107.Business.Mapping;
using NE107.Business.Payload;
using NE107.Business.Payload.Components;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;
using NE107StatusPlugin.UI.WPF.ViewModels.Utils;

namespace NE107StatusPlugin.UI.WPF.ViewModels.Mapping
{
  public class MappingViewModel : NotificationObject
  {
    private readonly IMappingTransmission mappingTransmission;

    private readonly HMI.Core.Infrastructure.Interfaces.IEnvironment environment;

    private readonly HMI.Core.Infrastructure.Interfaces.ITextTable textTable;

    private readonly HMI.Core.Infrastructure.Interfaces.DeviceAccess.IDeviceAccess deviceAccess;

    private readonly StatusInfo infoSet;

    private readonly bool isMultiselectionEnabled;

    private MappingState mappingState;

    private bool isMassUpdate;

    private Action<NotificationContainer.HideStateArgument> notificationPanelClosed;

    private NotificationContainer.eViewType notificationPanelType;

    private readonly DelegateCommand readCommand;
    private readonly DelegateCommand setDefaultCommand;
    private readonly DelegateCommand writeCommand;

    private string writeCommandTooltip;

    public MappingViewModel(MappingConfig config)
    {
      environment = config.Environment;
      deviceAccess = config.DeviceAccess;
      textTable = config.TextTable;

      // The handler is removed before it is added, so this instance's handler is attached only
      // once.
      deviceAccess.OnlineAccess.ConnectionState.DeviceConnectionStateChaged -= ConnectionState_DeviceConnectionStateChaged;
      deviceAccess.OnlineAccess.ConnectionState.DeviceConnectionStateChaged += ConnectionState_DeviceConnectionStateChaged;

      InitializeLabels();
      // The yes/no panel opened by OnSetDefault calls this delegate when it closes.
      NotificationPanelClosed = NotificationPanelClosedForSetToDefault;
      
      mappingTransmission = config.MappingTransmission;
      config.MappingUpdated += OnConfigMappingUpdated;

      readCommand = new DelegateCommand(OnRead, CanRead);
      setDefaultCommand = new DelegateCommand(OnSetDefault, CanSetDefault);
      writeCommand = new DelegateCommand(OnWrite, CanWrite);

      infoSet = config.StatusInfo;
      isMultiselectionEnabled = config.IsMultiCategorySelection;
      IsEventMasking = config.IsEventMaskable;
      Categories = BuildCategories(infoSet);
      // The width is one label width per category plus one extra column; for example, 4 categories
      // give (4 + 1) * 30 = 150.
      CategoryWidth = (Categories.Count + 1) * OneCategoryLabelWidth;
      // The flag is raised while groups are built and handlers attached, so any IsPresent or
      // IsEnabled change in that span is not written to the transmission.
      isMassUpdate = true;
      EventGroups = BuildEventGroups(infoSet, Categories, config.IsMultiCategorySelection, config.IsCompressionEnabled);
      isMassUpdate = false;

      // Starting in Default makes the dispatcher run ExternalUpdate, which fills the view models
      // from the payload before the first read.
      StateChanged(MappingState.Default);
      InitialRead();
    }

    private string stateText;

    public string StateText
    {
      get => stateText;
      private set => SetProperty(ref stateText, value);
    }
    
    /// <summary>
    /// This fixed column width is the multiplier for CategoryWidth.
    /// </summary>
    public int OneCategoryLabelWidth => 30;
    

    #region HMI Framework

    public string MappingLabel { get; private set; }

    public string EventGroupLabel { get; private set; }

    public string SingleEventLabel { get; private set; }

    public string EventDescriptionLabel { get; private set; }

    public string EventActionsLabel { get; private set; }

    public List<EventGroupMappingViewModel> EventGroups { get; set; }

    public List<CategoryMappingViewModel> Categories { get; set; }

    public double CategoryWidth { get; private set; }
    
    public bool IsEventMasking { get; private set; }

    #endregion

    public string AskResetToDefaultTitle => textTable.GetText("NE107StatusPlugin.Title.ResetMapping");
    public string AskResetToDefaultMessage => textTable.GetText("NE107StatusPlugin.Question.ResetMapping");
    public string ButtonYesText => textTable.GetText("HMI.Controls.WPF.Notification.YesButtonText");
    public string ButtonNoText => textTable.GetText("HMI.Controls.WPF.Notification.NoButtonText");
    public Action<NotificationContainer.HideStateArgument> NotificationPanelClosed
    {
      get => notificationPanelClosed;
      set => SetProperty(ref notificationPanelClosed, value);
    }
    public NotificationContainer.eViewType NotificationPanelType
    {
      get => notificationPanelType;
      set => SetProperty(ref notificationPanelType, value);
    }

    public System.Windows.Input.ICommand ReadCommand => readCommand;
    public string ReadCommandTooltip { get; private set; }

    public System.Windows.Input.ICommand SetDefaultCommand => setDefaultCommand;
    public string SetDefaultCommandTooltip { get; private set; }

    public System.Windows.Input.ICommand WriteCommand => writeCommand;
    public string WriteCommandTooltip => writeCommandTooltip;

    /// <summary>
    /// The connection state feeds CanRead and CanWrite, so all three commands are told to re-query
    /// on the UI thread.
    /// </summary>
    private void ConnectionState_DeviceConnectionStateChaged(object sender, HMI.Core.Infrastructure.DeviceAccess.DeviceConnectionStateChangedEventArgs e)
    {
      System.Windows.Application.Current.Dispatcher.InvokeAsync(() =>
      {
        readCommand.RaiseCanExecuteChanged();
        writeCommand.RaiseCanExecuteChanged();
        setDefaultCommand.RaiseCanExecuteChanged();
      });
    }

    private void InitializeLabels()
    {
      MappingLabel = textTable.GetText(Constants.TextRefMappingHeadline);
      EventGroupLabel = textTable.GetText(Constants.TextRefMappingGroups);
      SetDefaultCommandTooltip = textTable.GetText("NE107StatusPlugin.Action.SetMappingToDefault");
      ReadCommandTooltip = textTable.GetText("NE107StatusPlugin.Action.ReadMapping");
      writeCommandTooltip = textTable.GetText("NE107StatusPlugin.Action.WriteMapping");
      SingleEventLabel = textTable.GetText("NE107StatusPlugin.SingleEvent");
      EventDescriptionLabel = textTable.GetText("NE107StatusPlugin.Description");
      EventActionsLabel = textTable.GetText("NE107StatusPlugin.Actions");
    }

    private void InitialRead()
    {
      // The read waits two seconds on a pool thread and then goes back to the UI thread, where it
      // runs only if CanRead holds at that moment.
      System.Threading.Tasks.Task.Run(async () =>
      {
        await System.Threading.Tasks.Task.Delay(TimeSpan.FromMilliseconds(2000));
        await System.Windows.Application.Current.Dispatcher.BeginInvoke(new Action(() =>
        {
          if (CanRead(null))
          {
            OnRead(null);
          }
        }));
      });
    }

    /// <summary>
    /// The transmission reports its state here, and StateChanged updates the text, the commands
    /// and, for Read or Default, the view models.
    /// </summary>
    private void OnConfigMappingUpdated(object sender, MappingEventArgs e)
    {
      StateChanged(e.State);
    }

    /// <summary>
    /// Writes the mapping to the payload and then refreshes each group's category mapping and
    /// single events. The flag stops the change handlers from writing the refreshed values back to
    /// the arguments. The finally block clears the flag even if a step throws, so later user edits
    /// are not silently ignored.
    /// </summary>
    public void ExternalUpdate()
    {
      isMassUpdate = true;

      try
      {
        mappingTransmission.WriteMappingToPayload(infoSet);

        foreach (var group in EventGroups)
        {
          group.UpdateCategoryMapping();
          group.UpdateSingleEvents();
        }
      }
      finally
      {
        isMassUpdate = false;
      }
    }

    private void SetStateText()
    {
      // A state not listed here leaves StateText unchanged.
      switch (mappingState)
      {
        case MappingState.Read:
          StateText = textTable.GetText(Constants.TextRefMappingRead);
          break;
        case MappingState.Reading:
          StateText = textTable.GetText(Constants.TextRefMappingReading);
          break;
        case MappingState.Writing:
          StateText = textTable.GetText(Constants.TextRefMappingWriting);
          break;
        case MappingState.Written:
          StateText = textTable.GetText(Constants.TextRefMappingWritten);
          break;
        case MappingState.Default:
          StateText = textTable.GetText(Constants.TextRefMappingDefault);
          break;
        case MappingState.Changed:
          StateText = textTable.GetText(Constants.TextRefMappingChanged);
          break;
        case MappingState.Error:
          StateText = textTable.GetText(Constants.TextRefMappingError);
          break;
      }
    }

    private List<EventGroupMappingViewModel> BuildEventGroups(StatusInfo infoSet, List<CategoryMappingViewModel> categories, bool multipleCategories, bool isCompressionEnabled)
    {
      var groups = new List<EventGroupMappingViewModel>();

      // Null groups and groups without events get no view model, and each group that is kept has
      // handlers on its categories and single events.
      foreach (var infoGroup in infoSet.GetEventGroups(true))
      {
        if (infoGroup != null && infoGroup.GetAllEvents().Any())
        {
          var group = new EventGroupMappingViewModel(infoGroup, categories, multipleCategories, isCompressionEnabled);

          foreach (var category in group.GroupCategories)
          {
            category.PropertyChanged += OnCategoryPropertyChanged;
          }

          foreach (var singleEvent in group.SingleEvents)
          {
            singleEvent.PropertyChanged += OnEventPropertyChanged;
          }

          groups.Add(group);
        }
      }

      // Groups with category selection enabled come first, and each part is then ordered by
      // descending Id.
      return groups.OrderByDescending(x => x.IsCategorySelectionEnabled).ThenByDescending(x => x.Id).ToList();
    }

    private List<CategoryMappingViewModel> BuildCategories(StatusInfo infoSet)
    {
      var categories = new List<CategoryMappingViewModel>();

      foreach (var info in infoSet.GetCategories())
      {
        if (info != null)
        {
          CategoryMappingViewModel viewModel = new CategoryMappingViewModel(info, null, isMultiselectionEnabled);

          categories.Add(viewModel);
        }
      }

      // Categories are ordered by descending category Id, which is the column order passed to
      // every group.
      return categories.OrderByDescending(x => x.Category.Id).ToList();
    }

    /// <summary>
    /// Reacts only to IsPresent changes of categories that belong to a group, and only outside mass
    /// updates. The category with mask 1 is handled apart from all the others.
    /// </summary>
    private void OnCategoryPropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      if (isMassUpdate)
      {
        return;
      }

      if (!e.PropertyName.Equals("IsPresent") || !(sender is CategoryMappingViewModel))
      {
        return;
      }

      var category = sender as CategoryMappingViewModel;
      var group = category.EventGroup;

      if (group == null)
      {
        return;
      }

      // With multiselection, when a category is cleared while its bit is still in the group mask,
      // the mask-1 category is selected if no other category stays selected.
      if (isMultiselectionEnabled && !category.IsPresent && (group.EventGroup.CategoryMask & category.Category.Mask) == category.Category.Mask)
      {
        var selectedUserCategories = group.GroupCategories.Where(c => c.Category.Mask != 1UL && c.IsPresent);

        if (selectedUserCategories.Any() && selectedUserCategories.Count() == 1 && selectedUserCategories.First().Category.Mask == category.Category.Mask)
        {
          group.GroupCategories.FirstOrDefault(c => c.Category.Mask == 1UL).SetPresence(true);
        }
        else if (!selectedUserCategories.Any())
        {
          group.GroupCategories.FirstOrDefault(c => c.Category.Mask == 1UL).SetPresence(true);
        }
      }
      else if (isMultiselectionEnabled && category.IsPresent && (group.EventGroup.CategoryMask & category.Category.Mask) != category.Category.Mask)
      {
        // With multiselection, when a category whose bit is not yet in the mask is selected, mask
        // 1 and the other categories exclude each other. Selecting mask 1 clears every other
        // category, and selecting any other category clears mask 1.
        if (category.Category.Mask == 1UL)
        {
          group.GroupCategories.ForEach(c => { if (c.Category.Mask != 1UL) c.SetPresence(false); });
        }
        else
        {
          group.GroupCategories.FirstOrDefault(c => c.Category.Mask == 1UL).SetPresence(false);
        }
      }
      else if (category.IsPresent && !isMultiselectionEnabled)
      {
        // Without multiselection, selecting a category first zeroes the group mask so that the
        // bits of earlier categories are dropped.
        group.EventGroup.CategoryMask = 0UL;
      }

      // The change is applied to the group mask first, so the arguments are written from the
      // updated info set.
      group.UpdateCategoryMask(category.Category, category.IsPresent);

      mappingTransmission.WriteMappingToArguments(infoSet);
    }

    private void OnEventPropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      if (isMassUpdate)
      {
        return;
      }

      // Only IsEnabled changes on event view models reach the arguments.
      if (!e.PropertyName.Equals("IsEnabled") || !(sender is EventViewModel))
      {
        return;
      }

      mappingTransmission.WriteMappingToArguments(infoSet);
    }    

    private bool CanWrite(object obj)
    {
      return !ShouldDisableButtons(onlineOnly: true);
    }

    private void OnWrite(object obj)
    {
      mappingTransmission.WriteToDevice();
    }
    
    /// <summary>
    /// Resetting needs no online device, only that no read or write is in progress; reading and
    /// writing also need a connection.
    /// </summary>
    private bool CanSetDefault(object obj)
    {
      return !ShouldDisableButtons(onlineOnly: false);
    }

    private void OnSetDefault(object obj)
    {
      // This only opens the yes/no panel, and the reset itself happens in
      // NotificationPanelClosedForSetToDefault when the user answers Yes.
      NotificationPanelType = NotificationContainer.eViewType.YesNo;
    }

    private bool CanRead(object obj)
    {
      return !ShouldDisableButtons(onlineOnly: true);
    }

    private void OnRead(object obj)
    {
      mappingTransmission.ReadFromDevice();
    }

    /// <summary>
    /// For example, with the state Read and the device offline, Read and Write are disabled while
    /// Set Default stays enabled.
    /// </summary>
    private bool ShouldDisableButtons(bool onlineOnly)
    {
      return (onlineOnly && !IsDeviceConnected())
          || mappingState == MappingState.Reading
          || mappingState == MappingState.Writing;
    }

    /// <summary>
    /// The field and the text are set at once on the calling thread, and the command refresh and
    /// ExternalUpdate run later on the dispatcher. The lambda switches on the parameter, not the
    /// field, so it acts on the state it was given even if a newer state arrives first.
    /// </summary>
    public void StateChanged(MappingState mappingState)
    {
      this.mappingState = mappingState;
      SetStateText();

      System.Windows.Application.Current.Dispatcher.InvokeAsync(() =>
      {
        readCommand.RaiseCanExecuteChanged();
        writeCommand.RaiseCanExecuteChanged();
        setDefaultCommand.RaiseCanExecuteChanged();

        switch (mappingState)
        {
          case MappingState.Read:
            ExternalUpdate();
            break;

          case MappingState.Default:
            ExternalUpdate();
            break;
        }
      });
    }

    /// <summary>
    /// Any exception while reading the connection state counts as offline.
    /// </summary>
    private bool IsDeviceConnected()
    {
      try
      {
        return deviceAccess.OnlineAccess.ConnectionState.Online;
      }
      catch (Exception)
      {
      }

      return false;
    }

    private void NotificationPanelClosedForSetToDefault(NotificationContainer.HideStateArgument e)
    {
      if (e.HideState == NotificationContainer.eHideState.Yes)
      {
        mappingTransmission.SetToDefault();
      }
    }
  }
}
