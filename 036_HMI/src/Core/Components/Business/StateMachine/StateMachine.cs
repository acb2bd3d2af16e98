using System;
using System.Collections.Generic;
using System.ComponentModel;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Clock;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace HMI.Core.Components.Business.StateMachine
{
    /// <summary>
    /// Runs the current state, and the one it hands over to, until a state waits for the device
    /// (its answer goes on from there) or the run comes back to a state of the initial state's type
    /// (or to none). Then the attached components are told the outcome: NotifySuccess when the
    /// status is Success, else NotifyFailure. A clock tick runs the machine again.
    /// </summary>
    public class StateMachine : IStateMachine
    {
        private readonly List<IDataProcessor> attachedComponents = new List<IDataProcessor>();
        private readonly object sync = new object();
        private IState initialState;
        private IState acting;
        private IState waiting;
        private Action answerWhileActing;
        private bool running;

        public event ProgressChangedEventHandler ProgressChanged;

        public string PluginId { get; private set; }

        public bool IsStopped { get; private set; }

        public IState CurrentState { get; set; }

        public IClock Clock { get; private set; }

        public StateMachineStatus Status { get; set; }

        public IPayload Payload { get; set; }

        public IEnumerable<IDataProcessor> AttachedComponents
        {
            get
            {
                lock (this.attachedComponents)
                {
                    return this.attachedComponents.ToArray();
                }
            }
        }

        public void Initialize(IState initialState, IPayload payload, IClock clock = null, string pluginId = null)
        {
            if (this.Clock != null)
            {
                this.Clock.OnTimeElapsed -= this.OnTimeElapsed;
            }

            lock (this.sync)
            {
                this.initialState = initialState;
                this.CurrentState = initialState;
                this.Payload = payload;
                this.Clock = clock;
                this.PluginId = pluginId;
                this.running = false;
                this.waiting = null;
            }

            if (clock != null)
            {
                clock.OnTimeElapsed += this.OnTimeElapsed;
            }
        }

        /// <summary>
        /// A component is attached once, however often it is attached.
        /// </summary>
        public void Attach(IDataProcessor component)
        {
            lock (this.attachedComponents)
            {
                if (!this.attachedComponents.Contains(component))
                {
                    this.attachedComponents.Add(component);
                }
            }
        }

        public void Detach(IDataProcessor component)
        {
            lock (this.attachedComponents)
            {
                this.attachedComponents.Remove(component);
            }
        }

        /// <summary>
        /// Tells the attached components the outcome of the last run again.
        /// </summary>
        public void UpdateAttachments()
        {
            foreach (IDataProcessor component in this.AttachedComponents)
            {
                if (this.Status == StateMachineStatus.Success)
                {
                    component.NotifySuccess(this.Payload);
                }
                else
                {
                    component.NotifyFailure();
                }
            }
        }

        /// <summary>
        /// Starts a run from the current state; while a run is going on this does nothing.
        /// </summary>
        public void Run()
        {
            lock (this.sync)
            {
                if (this.running)
                {
                    return;
                }

                this.running = true;
                this.IsStopped = false;
            }

            this.Execute(true);
        }

        public void Restart()
        {
            this.Stop();
            this.CurrentState = this.initialState;
            this.Run();
        }

        /// <summary>
        /// Halts the machine; an answer of the device that comes later is dropped.
        /// </summary>
        public void Stop()
        {
            lock (this.sync)
            {
                this.IsStopped = true;
                this.running = false;
                this.waiting = null;
            }

            this.Clock?.Stop();
        }

        public void OnProgressChanged(int percent)
        {
            this.ProgressChanged?.Invoke(this, new ProgressChangedEventArgs(percent, null));
        }

        /// <summary>
        /// Called by a state when the device answered; the answer handler runs and the run goes on.
        /// </summary>
        internal void OnDeviceAnswered(IState state, Action answerHandler)
        {
            lock (this.sync)
            {
                if (this.acting == state)
                {
                    // The answer came before Act returned: Execute handles it.
                    this.answerWhileActing = answerHandler;
                    return;
                }

                if (this.waiting != state)
                {
                    return;
                }

                this.waiting = null;
            }

            this.Execute(false, answerHandler);
        }

        /// <summary>
        /// Runs the device's answer (if any) and the states that follow, until a state waits for the
        /// device or the run ends; a state that throws ends the run as a Failure.
        /// </summary>
        private void Execute(bool firstState, Action answerHandler = null)
        {
            IState state = null;
            try
            {
                while (true)
                {
                    if (answerHandler != null)
                    {
                        answerHandler();
                        firstState = false;
                    }

                    lock (this.sync)
                    {
                        if (this.IsStopped)
                        {
                            return;
                        }

                        state = this.CurrentState;
                        if (state == null || (!firstState && state.IsSimilar(this.initialState)))
                        {
                            this.running = false;
                            break;
                        }

                        this.acting = state;
                        this.answerWhileActing = null;
                    }

                    state.Act();
                    lock (this.sync)
                    {
                        this.acting = null;
                        answerHandler = this.answerWhileActing;
                        if (answerHandler == null && this.CurrentState == state)
                        {
                            this.waiting = state;
                            return;
                        }
                    }

                    firstState = false;
                }
            }
            catch (Exception e)
            {
                Logger.Error("StateMachine: " + state?.GetType().Name + " failed", e);
                lock (this.sync)
                {
                    this.acting = null;
                    this.running = false;
                }

                this.Status = StateMachineStatus.Failure;
                this.CurrentState = this.initialState;
            }

            this.UpdateAttachments();
        }

        private void OnTimeElapsed(object sender, EventArgs e)
        {
            this.Run();
        }
    }
}
