/*
 * Base for recording providers that hook a control's events and report them as recording events.
 * The agent first calls InitializeRecordingProvider, which consults the subclass through
 * AcceptControl and AttachToControlEvents. Later it calls DisposeRecordingProvider, which calls
 * DetachFromControlEvents. In between, subclasses use CreateEvent and RecordEvent to send events
 * through the event source.
 */
using System;
using System.Windows.Browser;

namespace FensaRex.TestComplete.AgAgent.UI.CustomControls {
    public class BaseRecordingProvider {
        private object control;
        private string controlObjectMoniker;
        private string controlHookObjectKey;
        private IEventSourceAgent eventSource;
        private bool isControlAccepted;

        internal bool InitializeRecordingProvider(object control, string controlObjectMoniker, string controlHookObjectKey,
                                                  IEventSourceAgent eventSource) {
            // Set true before attaching so that, if AttachToControlEvents throws, the dispose call
            // still runs DetachFromControlEvents and undoes any partial attach. The rejection path
            // clears it first so dispose skips the detach.
            isControlAccepted = true;
            if (AcceptControl(control)) {
                this.control = control;
                this.eventSource = eventSource;
                this.controlObjectMoniker = controlObjectMoniker;
                this.controlHookObjectKey = controlHookObjectKey;
                    try {
                        this.AttachToControlEvents(control);
                    } catch {
                        DisposeRecordingProvider();
                        isControlAccepted = false;
                        return false;
                    }
                return true;
            } else {
                isControlAccepted = false;
                DisposeRecordingProvider();
                return false;
            }
        }

        /// <summary>
        /// Detach exceptions are swallowed and references are cleared in every case; a second call
        /// only clears already null references.
        /// </summary>
        internal void DisposeRecordingProvider() {
            if (isControlAccepted) {
                try {
                    this.DetachFromControlEvents();
                } catch {
                }
                isControlAccepted = false;
            }

            this.eventSource = null;
            this.control = null;
        }

        /// <summary>
        /// Returns null when recording is stopped or the host call fails.
        /// </summary>
        protected IRecordingEvent CreateEvent(Guid EventType) {
            return eventSource.CreateRecordingEvent(EventType);
        }

        /// <summary>
        /// Returns false without contacting the host for a null event, a disposed provider, an
        /// event lacking IRecordingEventInternal, or one that cannot be recorded. Once sent, the
        /// event is disposed whatever the result.
        /// </summary>
        protected bool RecordEvent(IRecordingEvent recordingEvent) {
            if (recordingEvent == null)
                return false;
            if (eventSource == null)
                return false;
            if (!(recordingEvent is IRecordingEventInternal))
                return false;
            if (!(recordingEvent as IRecordingEventInternal).CanBeRecorded())
                return false;

            bool result = eventSource.ProcessRecordingEvent(recordingEvent, controlObjectMoniker, controlHookObjectKey);
            DisposeEvent(recordingEvent);
            return result;
        }

        private void DisposeEvent(IRecordingEvent recordingEvent) {
            if (recordingEvent is IRecordingEventInternal) {
                IRecordingEventInternal recordingEventInternal = (recordingEvent as IRecordingEventInternal);
                recordingEventInternal.DisposeRecordingEvent();
            }
        }

        /// <summary>
        /// Subclasses override these hooks; the defaults accept every control and attach nothing.
        /// </summary>
        protected virtual bool AcceptControl(object control) {
            return true;
        }

        protected virtual void AttachToControlEvents(object control) {
        }

        protected virtual void DetachFromControlEvents() {
        }
    }
}
