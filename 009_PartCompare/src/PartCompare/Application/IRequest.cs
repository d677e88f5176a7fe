using System.Threading;
using System.Threading.Tasks;

namespace PartCompare.Application
{
    /// <summary>
    /// A request whose handler answers with a TResponse.
    /// </summary>
    public interface IRequest<TResponse>
    {
    }

    /// <summary>
    /// Marks a request that starts a whole run.
    /// </summary>
    public interface IBaseRequest
    {
    }

    public interface IRequestHandler<TRequest, TResponse> where TRequest : IRequest<TResponse>
    {
        bool CanHandle(TRequest request);
        Task<TResponse> Handle(TRequest request, CancellationToken cancellationToken = default(CancellationToken));
    }
}
