# make test: builds the stand-ins, the program and the tests, and runs the tests (under a display).
# make run: starts the program with the stand-ins of stubs/.
export LD_LIBRARY_PATH := $(CURDIR)/stubs/lib
export PATH := $(CURDIR)/stubs/bin:$(PATH)
export MONO_IOMAP := all
PRELOAD := LD_PRELOAD=$(CURDIR)/stubs/lib/libshellopen.so
PORT ?= 8642
.PHONY: test run

test:
	$(MAKE) -C stubs/native
	$(PRELOAD) dotnet test tests -clp:ErrorsOnly

run:
	$(MAKE) -C stubs/native
	dotnet build src -clp:ErrorsOnly
	python3 stubs/web/server.py $(PORT) & server=$$!; \
	http_proxy=http://127.0.0.1:$(PORT) $(PRELOAD) mono src/bin/Debug/net48/AntiHacker.exe; \
	kill $$server 2>/dev/null || true
