// Stand-in for the hosted management service: its faults carry the whole exception text as the reason
// (as 029's own WcfErrorHandler does), which the clients match on, e.g. "System.InvalidOperationException: Authentication failed".
using System;
using System.Collections.ObjectModel;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;

namespace BraberexManagementService
{
    public class FaultWithExceptionText : IErrorHandler, IServiceBehavior
    {
        public bool HandleError(Exception error) => true;

        public void ProvideFault(Exception error, MessageVersion version, ref Message fault)
        {
            var fe = new FaultException(error.ToString(), new FaultCode("Sender"));
            fault = Message.CreateMessage(version, fe.CreateMessageFault(), fe.Action);
        }

        public void AddBindingParameters(ServiceDescription d, ServiceHostBase h, Collection<ServiceEndpoint> e, BindingParameterCollection p) { }

        public void ApplyDispatchBehavior(ServiceDescription d, ServiceHostBase host)
        {
            foreach (ChannelDispatcher dispatcher in host.ChannelDispatchers) dispatcher.ErrorHandlers.Add(this);
        }

        public void Validate(ServiceDescription d, ServiceHostBase h) { }
    }
}
