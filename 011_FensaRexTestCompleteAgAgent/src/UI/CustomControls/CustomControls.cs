/*
 * Carries typed data values, each keyed by a Guid, from a recording event to an agent. Each typed
 * setter of RecordingEvent funnels into one private SetData. SetData forwards the boxed value,
 * with the event's id, to the IRecordingEventAgent given at construction. After
 * DisposeRecordingEvent clears the id and the agent, the setters do nothing and CanBeRecorded
 * reports false.
 */
using System;
using System.Windows;
using System.Windows.Browser;


namespace FensaRex.TestComplete.AgAgent.UI.CustomControls
{
    internal interface IEventSourceAgent
    {
        IRecordingEvent CreateRecordingEvent(Guid eventType);
        bool ProcessRecordingEvent(IRecordingEvent recordingEvent, string controlObjectMoniker, string controlHookObjectKey);
        bool IsRecordingInProgress();     
    }



    public interface IRecordingEvent
    {
        void SetDataBoolean(Guid dataType, bool data);
        void SetDataInt32(Guid dataType, int data);
        void SetDataUInt32(Guid dataType, uint data);
        void SetDataSingle(Guid dataType, float data);
        void SetDataDouble(Guid dataType, double data);
        void SetDataString(Guid dataType, string data);
    }

    [ScriptableType]
    public class RecordingEvent : IRecordingEvent, IRecordingEventInternal
    {
        string eventId;
        IRecordingEventAgent agent;

        /// <summary>
        /// Passing a null eventId gives an event that cannot be recorded from the start:
        /// CanBeRecorded returns false and every setter is ignored.
        /// </summary>
        internal RecordingEvent(string eventId, IRecordingEventAgent agent)
        {
            this.eventId = eventId;
            this.agent = agent;
        }

        public void SetDataBoolean(Guid dataType, bool data)
        {
            SetData(dataType, data);
        }
        public void SetDataInt32(Guid dataType, int data)
        {
            SetData(dataType, data);
        }
        public void SetDataUInt32(Guid dataType, uint data)
        {
            SetData(dataType, data);
        }
        public void SetDataSingle(Guid dataType, float data)
        {
            SetData(dataType, data);
        }
        public void SetDataDouble(Guid dataType, double data)
        {
            SetData(dataType, data);
        }
        public void SetDataString(Guid dataType, string data)
        {
            SetData(dataType, data);
        }

        public string GetEventId()
        {
            return eventId;
        }

        public bool CanBeRecorded()
        {
            return eventId != null;
        }

        /// <summary>
        /// Clearing eventId is what disables the object. The agent is dropped with it, so the one
        /// null check on eventId in SetData also keeps it from calling through a null agent.
        /// </summary>
        public void DisposeRecordingEvent()
        {
            eventId = null;
            agent = null;
        }
        
        /// <summary>
        /// Boxes each typed value into object, so all six setters share one path to
        /// IRecordingEventAgent.SetRecordingEventData.
        /// </summary>
        void SetData(Guid dataType, object data)
        {
            if (eventId != null)
                agent.SetRecordingEventData(eventId, dataType, data);
        }
    }

    internal interface IRecordingEventAgent
    {
        void SetRecordingEventData(string eventId, Guid dataType, object data);
    }

    internal interface IRecordingEventInternal
    {
        string GetEventId();
        bool CanBeRecorded();
        void DisposeRecordingEvent();
    }
}
