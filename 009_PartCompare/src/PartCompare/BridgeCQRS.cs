/*
 * Dispatches a request to its handler. GetHandler creates a RequestHandlerWrapperImpl closed over
 * the request's runtime type and TResponse, and Send and CanHandle forward to it. A null request
 * throws ArgumentNullException, and every call builds a new wrapper.
 */
using PartCompare.Application;
using PartCompare.Domain.Entities;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace PartCompare
{
	public static class BridgeCQRS
    {        
        public static async Task<TResponse> Send<TResponse>(IRequest<TResponse> request, CancellationToken ct = default(CancellationToken))
        {
            return await GetHandler(request).Handle(request, ct);
        }

        public static bool CanHandle<TResponse>(IRequest<TResponse> request)
        {
            return GetHandler(request).CanHandle(request);
        }

        static RequestHandlerWrapper<TResponse> GetHandler<TResponse>(IRequest<TResponse> request)
        {
			if(request == null)
				throw new ArgumentNullException(nameof(request));

			var requestType = request.GetType();            

		    return (RequestHandlerWrapper<TResponse>)Activator.CreateInstance(typeof(RequestHandlerWrapperImpl<,>).MakeGenericType(requestType, typeof(TResponse)));            
        }
    }
}
