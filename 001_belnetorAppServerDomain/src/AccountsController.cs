/*
 * Exposes account registration, listing, update and deletion over HTTP to authenticated callers,
 * each scoped to the client application named in the client_id header. The two write actions copy
 * that header onto the account before handing it to AccountsManager, while listing and deletion go
 * straight to AccountsRepository.
 */
using System;
using System.Net;
using System.Web.Http;
using belnetor.App.Server.Extensions;
using belnetor.Auth;

namespace belnetor.App.Server.Domain
{
    [Authorize]
    [RoutePrefix("api/accounts")]
    public class AccountsController : ApiController
    {
        [Route("register")]
        [HttpPost]
        public IHttpActionResult Register(AccountItem account, [FromHeader("client_id")]string clientId)
        {
            if (!ModelState.IsValid)
                return BadRequest(ModelState);
            try
            {
                // The header value overwrites any ClientAppId sent in the body, so the account is
                // tied to the calling client and not to what the body claims.
                account.ClientAppId = clientId;
                AccountsManager.RegisterAccount(account);
                return Ok();
            }
            catch (Exception e)
            {
                // Any failure becomes a 400 response whose body is the bare exception message.
                return Content(HttpStatusCode.BadRequest, e.Message);
            }
        }

        [HttpGet]
        public IHttpActionResult Get([FromHeader("client_id")]string clientId)
        {
            return Ok(AccountsRepository.GetAll(clientId));
        }

        [Route("update")]
        [HttpPost]
        public IHttpActionResult Update(AccountItem account, [FromHeader("client_id")]string clientId)
        {
            if (!ModelState.IsValid)
                return BadRequest(ModelState);
            try
            {
                account.ClientAppId = clientId;
                AccountsManager.UpdateAccount(account);
                return Ok();
            }
            catch (Exception e)
            {
                return Content(HttpStatusCode.BadRequest, e.Message);
            }
        }

        [Route("{uniqName}")]
        [HttpDelete]
        public IHttpActionResult Delete(string uniqName, [FromHeader("client_id")]string clientId)
        {

            try
            {
                // Deletion skips the model-state check, and here the 400 body is Web API's error
                // object wrapping the message rather than a bare string.
                AccountsRepository.Delete(clientId, uniqName);
                return Ok();
            }
            catch (Exception e)
            {
                return BadRequest(e.Message);
            }
        }
    }
}
