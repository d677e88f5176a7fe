/*
 * Maps request-handler interface types to new handler instances. RequestHandlerWrapperImpl casts
 * the request to its concrete type and asks GetHandler for an IRequestHandler of that request and
 * response. Create compares that interface type against a fixed list, and GetHandler turns
 * construction failures or an unlisted type into InvalidOperationException.
 */
using PartCompare.Application;
using PartCompare.Application.Commands;
using PartCompare.Domain.Entities;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Threading.Tasks;

namespace PartCompare
{
    internal abstract class RequestHandlerBase
    {
        protected static THandler GetHandler<THandler>() where THandler : class
        {
            THandler handler;

            try
            {
                handler = Create<THandler>();
            }
            catch (Exception e)
            {
                // Wrapping keeps the original failure as InnerException and names the handler type
                // that was requested.
                throw new InvalidOperationException($"Error constructing handler for request of type {typeof(THandler)}.", e);
            }

            // Create returns null for any interface type not matched below, so a new request type
            // needs its own branch there or this throws.
            if (handler == null)
                throw new InvalidOperationException($"Handler was not found for request of type {typeof(THandler)}.");

            return handler;
        }

        static THandler Create<THandler>() where THandler : class
        {
            // Matching is by exact closed interface type, so a handler for one request/response
            // pair is never returned for another. Each call constructs a new handler; none is
            // reused.
            if (typeof(THandler) == typeof(IRequestHandler<ChangeStateCommand, bool>))
            {
                return new ChangeStateCommandHandler() as THandler;
            }
            
            if (typeof(THandler) == typeof(IRequestHandler<CompareVolumeRequest, ComparisonResult>))
            {
                return new CompareVolumeRequestHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<ComparisonRequest, ComparisonResult>))
            {
                return new ComparisonRequestHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<GenerateReportRequest, ReportModel>))
            {
                return new GenerateReportRequestHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<GetImagesRequest, Dictionary<Domain.Enumerations.CommonViews, Bitmap>>))
            {
                return new GetImagesRequestHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<GetDocumentPropertiesRequest, DocumentProperties>))
            {
                return new GetDocumentPropertiesRequestHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<SaveReportCommand, bool>))
            {
                return new SaveReportCommandHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<CreateAlignedCopyCommand, string>))
            {
                return new CreateAlignedCopyCommandHandler() as THandler;
            }

            if (typeof(THandler) == typeof(IRequestHandler<CompareAssemblyRequest, ComparisonResult>))
            {
                return new CompareAssemblyRequestHandler() as THandler;
            }

            return null;
        }
        
    }

    internal abstract class RequestHandlerWrapper<TResponse> : RequestHandlerBase
    {    
        public abstract Task<TResponse> Handle(IRequest<TResponse> request, CancellationToken ct = default(CancellationToken));
        public abstract bool CanHandle(IRequest<TResponse> request);
    }

    internal class RequestHandlerWrapperImpl<TRequest, TResponse> : RequestHandlerWrapper<TResponse> where TRequest : IRequest<TResponse>
    {
        public override Task<TResponse> Handle(IRequest<TResponse> request, CancellationToken ct = default(CancellationToken))
        {            
            // The cast to TRequest holds because the wrapper was created for the request's own
            // runtime type. Handle and CanHandle each obtain a separate handler, so they share no
            // handler state.
            return GetHandler<IRequestHandler<TRequest, TResponse>>().Handle((TRequest)request, ct);
        }

        public override bool CanHandle(IRequest<TResponse> request)
        {
            return GetHandler<IRequestHandler<TRequest, TResponse>>().CanHandle((TRequest)request);
        }
    }
}
